' Maintains the Activity table through one page that switches between a paged, sortable,
' searchable grid and an edit panel for adding, updating and deleting a record. On every request
' Page_Load checks the session and the module permission. On the first request it also loads the
' user's permission flags, custom labels, saved display settings and tax defaults into Session,
' then binds the grid. Opening a record runs fp_UpdateSessionVars, which copies the database row
' into Session keys, and then fp_fillControls, which copies those keys into the controls, so the
' two must run in that order. ViewState keeps the page mode ("Ac_mode"), the last grid command
' ("action") and the time-entry count used by the delete confirmation, while HideControls shows
' either the grid or the edit panel by setting CSS display styles.
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Globalization = System.Globalization

Public Class ActivityCodes
    Inherits System.Web.UI.Page

    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents Title As Global.System.Web.UI.HtmlControls.HtmlTitle
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlactionstrip As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents cmdFind As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents txtFind As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdHelp As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrint As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdAddNew As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAddNew As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label11 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddRows As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents chk_Status As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents cmdChange As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkChange As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents gridActivity As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents pnlEditPanel As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents cmdNext As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNext As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrevious As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrevious As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label10 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtactcode As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label9 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtactsub As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label8 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtactdesc As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label7 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label6 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbtax1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbtax2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbtax3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtactrate3 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtactcostrate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtactrat1 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtactrat2 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtactbillrate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtminhrs As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtactmemo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtactotbillrate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label94 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtActivityDefaultGroup As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents imgLstDefaultGroup As Global.System.Web.UI.WebControls.Image
    Protected WithEvents Label12 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkBillable As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkinactive As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents DDIncAccntID As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents DDExpnseAccntID As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Lbl1Other1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Lbl1Other2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TxtOther1 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TxtOther2 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Lbl1Other3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TxtOther3 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents memoTimeStamp As Global.System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgCustom1 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents imgCustom2 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents imgCustom3 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents pnlTB As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents cmdHelpEditPanel As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelpEditPanel As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrintEditPanel As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrintEditPanel As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdLinkFile As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAttachFiles As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdGroup As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkGroup As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdUpdate As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkUpdate As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSave As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNew As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNew As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdCancel As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkCancel As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents chkFilters As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtDecPlaces As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtBufferState As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents PanelAlert As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblTextDesc As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmdPnlOk As Global.System.Web.UI.WebControls.Button
    Protected WithEvents cmdPnlCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents currentDateString As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hidSelectedRow As Global.System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' Page fields are rebuilt on each request, so this holds the MAX_RECORDS setting only during
    ''' the first load, when fp_GetActivitySettings fills it; on postbacks it keeps its Integer
    ''' default of zero when BindGrid passes it to gf_GetDataTable.
    ''' </summary>
    Dim fs_MaxRecords As Integer
    ''' <summary>
    ''' Created in Page_Init around the three Other text boxes, then used to validate those fields
    ''' before an insert or update and to render them in Page_PreRender.
    ''' </summary>
    Dim objCustomUIActivity As clsCustomFields
    ''' <summary>
    ''' Filled by fp_GetActivityGroups and also stored under Session("ActivityGroupDataTable") for
    ''' the client group lookup; several methods declare a local dt that hides this field.
    ''' </summary>
    Dim dt As New DataTable
    ''' <summary>
    ''' Carries the saved "ORDER BY ..." clause from fp_GetActivitySettings to the first BindGrid
    ''' call, after which Page_Load sets it to Nothing.
    ''' </summary>
    Dim fs_StrSort As String = ""
#Region "Component Designer generated code"
    'Required by the Web Form Designer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

#End Region


#Region " Page Events"



    ''' <summary>
    ''' Runs before Page_Load on every request, so the custom-field helper exists and knows the
    ''' postback state before any handler validates or renders the Other fields.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init


        ' Three, matching the three Other text boxes handed to the custom-field helper below.
        gi_CustomCount = 3

        ' instantiate the clas variable.
        objCustomUIActivity = New clsCustomFields
        ' assign the text variable to the array of text box controls to recieve dynamically formatted controls
        objCustomUIActivity.CustomTextBoxes = New TextBox() {TxtOther1, TxtOther2, TxtOther3}
        ' set the ModuleID with the associated tables name
        objCustomUIActivity.CustomModuleID = "Activity Code"
        ' determine the page load cycle PostBack status 
        objCustomUIActivity.IsPagePostBack = Page.IsPostBack
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Both checks at the top end the response with Response.End, so a rejected request writes only
    ''' the message and no later page event or handler runs.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Put user code to initialize the page here
        If Session("ID") <> Session.SessionID Then
            'Session timeout 'disable 
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            ' The timeout text becomes the whole response because Response.End follows
            ' immediately.
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Under late binding a missing flag (Nothing) compares equal to False, so an absent
        ' MainSecurity_AC entry blocks the page just like an explicit False.
        If Session("MainSecurity_AC") = False Then
            'disable issue with regards handheld devices
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' The title is the activity label held in session; this page reads that key but never
        ' assigns it, and fp_GetActivityCodeCustomLabel does not set it either.
        Me.Page.Title = CStr(Session("Activity_CustomLabel"))
        ' Copies the session decimal-places value into a hidden field so client-side script can
        ' read it.
        txtDecPlaces.Value = Session("No_Decimals")
        gp_AddGlobalClientVar(Page)
        ' First-request setup, where order matters: fp_getUserSecurityActivity fills the
        ' permission flags that fp_NewActivity and fp_ImplementSecurities read,
        ' fp_GetActivitySettings fills fs_StrSort and fs_MaxRecords before BindGrid, and
        ' fp_NewActivity fills the account combos before resetting the edit values.
        If Not Page.IsPostBack Then  'if the form is accessed initially ie. NOT postback

            gp_FillNumofGridRowsDropdown(ddRows)
            fp_getUserSecurityActivity(Session("gs_UserID")) ' Get security Settings on which new records can stored and which may not
            gp_MessageAlert(5, Me.Page)
            'Get the Session("Activity_CustomLabel")
            fp_GetActivityCodeCustomLabel()
            fp_DisplayActivityCustomLabels()
            'Set the browser compatability settings for the page
            fp_SetBrowserCompatabilitySettings()
            'Set control attributes
            fp_setControlAttributes()
            ' Status 0 makes BindGrid add "WHERE IsInActive=0"; any other value lists inactive
            ' records too. The checkbox and status set here are then replaced from the user's
            ' saved SHOW_ACTIVE_ACTIVITY setting.
            Session("ActivityStatus") = 0
            chk_Status.Checked = True

            ' Placeholder only; fp_GetLastUserInfo replaces it with the user's last saved search
            ' text when one is stored.
            txtFind.Text = "Search Item.."

            'Get the clients last Display settings when accessing this form
            fp_GetActivitySettings()

            ' An unchecked active-only box switches BindGrid to its unfiltered branch by setting
            ' status -1.
            If chk_Status.Checked = False Then
                Session("ActivityStatus") = -1
            End If
            fp_GetLastUserInfo()
            ' The first bind uses the saved sort clause, for example "ORDER BY ActivityCode DESC",
            ' and page 0.
            BindGrid(fs_StrSort)
            ' Seeds the direction toggle that gridActivity_SortCommand reads and flips.
            Session("fs_LastSortOrder_AC") = "ASC"
            'Get Tax rates from Global Settings
            fp_GetACTaxRatesFromGlobalSettings()
            'Fill Activity Groups
            fp_GetActivityGroups()
            ' Prepares a blank record in the edit panel, with account combos filled and defaults
            ' set, although the panel stays hidden until Add New or a row is chosen.
            fp_NewActivity()
            fs_StrSort = Nothing
            'implement securities
            fp_ImplementSecurities()

            ' Starts with the grid and the action strip shown and the edit panel and its toolbar
            ' hidden.
            HideControls("Hide Edit Panel")

            'Initialise the date formatting string
            'used in java scripts call later on .this date string will be used as a parameter, when launching another window that
            'needs the shortdatessetting info
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
            ' Example: a culture pattern "M/d/yyyy" becomes "m/d/yyyy" after ToLower and "m/d/yy"
            ' after this replace.
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
            ' Deep link: an ActivityID in the query string is searched for and then opened for
            ' editing. The grid selection is still -1 here, so fp_UpdateSessionVars and the other
            ' ID lookups fall back to the query-string value. SelectedIndexChanged is called
            ' directly with ViewState("action") still empty, so the edit branch runs rather than
            ' the delete prompt.
            If Not Request.QueryString("ActivityID") Is Nothing Then
                If Request.QueryString("ActivityID") <> "" Then
                    txtFind.Text = Request.QueryString("ActivityID")
                    cmdFind_Click(Nothing, Nothing)
                    gridActivity_SelectedIndexChanged(Nothing, Nothing)
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Sets the attachment-count tooltip on both attach controls for the selected row; with no row
    ''' selected the tooltips are left unchanged.
    ''' </summary>
    Private Sub fp_GetCount_Attachments()

        If gridActivity.SelectedIndex = -1 Then
            'no row selected
        Else
            Dim intType As Integer = 19 'Indicated Activity Module
            ' Column 1 carries the ActivityID throughout the page; selection, editing, deletion
            ' and attachments all read the record key from this cell.
            Dim strID As String = gridActivity.SelectedItem.Cells(1).Text.Trim
            ' Type 19 here must stay equal to the Type=19 that fp_AttachFiles passes to
            ' FileAttach.aspx, so the count and the attachment screen refer to the same records.
            Dim strTooltip As String = gf_GetLinkFilesCount(intType, strID)

            cmdLinkFile.ToolTip = strTooltip
            lnkAttachFiles.ToolTip = strTooltip
        End If
    End Sub
    ''' <summary>
    ''' Loads the user's stored view preferences; chk_Status is first set to True and then replaced
    ''' by the saved value.
    ''' </summary>
    Private Sub fp_GetActivitySettings()
        chk_Status.Checked = True
        ' The stored value is only the clause body written by gridActivity_SortCommand, such as
        ' "ActivityCode DESC", so the prefix gives "ORDER BY ActivityCode DESC"; with "ActivityID"
        ' passed in, the result is "ORDER BY ActivityID".
        fs_StrSort = "ORDER BY " & gf_GetSettings(Session("cnGlobal"), "GRIDSORTFIELD_ACTIVITY", "ActivityID", True, Session("gs_UserID").ToUpper)
        ' MAX_RECORDS is read without the user arguments, with Session("MaximumRecords") as the
        ' value passed in.
        fs_MaxRecords = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"))
        ' The string setting converts to Boolean on assignment: "1", written when the box is
        ' checked, gives True and "0" gives False.
        chk_Status.Checked = gf_GetSettings(Session("cnGlobal"), "SHOW_ACTIVE_ACTIVITY", "0", True, Session("gs_UserID").ToUpper)
        ' Restores the page-size choice saved by ddRows_SelectedIndexChanged, which stores the
        ' dropdown index, not the number of rows.
        ddRows.SelectedIndex = gf_GetSettings(Session("cnGlobal"), "NUMBER_OF_ROWS_ACTIVITY", ddRows.SelectedIndex, True, Session("gs_UserID").ToUpper)
    End Sub
    ''' <summary>
    ''' Stores only the current search text under Activity_DisplaySettings; any error while writing
    ''' is swallowed, so closing or adding a record goes ahead regardless.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        'Save Filters and search field
        Try
            Dim lsUID As String = Session("gs_UserID").ToUpper
            Dim lsSettings As String = ""

            'insert the users last search item into the db string
            lsSettings &= txtFind.Text.Trim

            gf_WriteSettings(Session("cnGlobal"), "Activity_DisplaySettings", lsSettings, True, lsUID)

        Catch ex As Exception
        End Try
    End Sub

    Private Sub fp_GetLastUserInfo()
        ' On Error Resume Next means a failed settings read just leaves txtFind as it was.
        On Error Resume Next
        Dim strSettingsValue As String
        Dim arrSettings() As String
        Dim strUID As String
        strUID = UCase(Session("gs_UserID"))

        Dim SettingsString As String = gf_GetSettings(Session("cnGlobal"), "Activity_DisplaySettings", "Search Item...", True, strUID)

        ' Only element 0 is used, so a single stored value round-trips: "abc" gives {"abc"}, and
        ' an empty stored string gives one empty element, which clears the search box.
        arrSettings = Split(SettingsString, " .| ")

        If UBound(arrSettings) >= 0 Then
            txtFind.Text = arrSettings(0)
        End If

    End Sub

    ''' <summary>
    ''' These session values become the tax defaults that fp_initializeControlValues puts into a new
    ''' record.
    ''' </summary>
    Public Sub fp_GetACTaxRatesFromGlobalSettings()

        Session("AC_RateTax1") = gf_GetSettings(Session("cnGlobal"), "TAXES_TAX1AMT", "0", False)
        Session("AC_RateTax2") = gf_GetSettings(Session("cnGlobal"), "TAXES_TAX2AMT", "0", False)
        Session("AC_RateTax3") = gf_GetSettings(Session("cnGlobal"), "TAXES_TAX3AMT", "0", False)

    End Sub

    ''' <summary>
    ''' Builds the group list used by the client-side group lookup. Each row's ID column joins group
    ''' ID, description and inactive flag with " |. ", for example "ALL |. All groups |. 0", and
    ''' NAME holds the description.
    ''' </summary>
    Private Sub fp_GetActivityGroups()
        Dim sSql As String = String.Empty


        ' The SQL Server form uses + and a CASE that turns -1 into '-1' and anything else into
        ' '0'; the other form uses the & operator and the raw IsInActive value.
        If UCase(Session("gs_DataProvider")) = "SQL" Then

            sSql = "SELECT  AGID" & " + ' |. ' + " & "COALESCE(AGDesc,'')" & " + ' |. ' + " & "(CASE WHEN" & " " & "ActivityGroup.IsInActive" & "= '-1' THEN '-1' ELSE '0' END) AS ID, " & _
                                                "AGDesc AS NAME from ActivityGroup ;"

        Else
            sSql = "SELECT  AGID & "" |. """ & "  " & "&" & " AGDesc & "" |. """ & "  & " & "IsInActive" & " AS ID, " & _
                                                "AGDesc AS NAME from ActivityGroup;"

        End If
        Try
            dt = gf_GetDataTable(Session("cnGlobal"), sSql, 0, 100, Session("MaximumRecords"))
            ' The session key must match the 'ActivityGroupDataTable' name passed to GetItems in
            ' fp_setControlAttributes. On a query error the Catch leaves the previous session
            ' table in place.
            Session("ActivityGroupDataTable") = dt
        Catch ex As Exception

        Finally
        End Try

    End Sub

#End Region

#Region " User Defined "

    ''' <summary>
    ''' Fills the income and expense dropdowns from the same query of active accounts, ordered by
    ''' account type and then account name. Each item's value is the AccountID and its text reads
    ''' "ID  -  Name |. Type". Errors are swallowed, leaving the lists as they were.
    ''' </summary>
    Public Sub fp_FillAccountCombos()

        Dim sSql As String = ""
        Try
            sSql = "SELECT AccountList.AccountID  as ID, AccountList.AccountID +  '  -  ' + AccountList.AccountName  + ' |. ' + AccountTypeList.AccountTypeName AS ActName "
            sSql += "FROM AccountTypeList INNER JOIN AccountList ON (AccountTypeList.AccountTypeID = AccountList.AccountTypeID AND AccountList.IsInActive <>-1)"
            sSql += "ORDER BY AccountTypeList.AccountTypeName, AccountList.AccountName;"

            'fill combo boxes with account list for this activity
            DDIncAccntID.Items.Clear()
            DDIncAccntID.DataSource = gf_GetDataTable(Session("cnGlobal"), sSql, 0, 10, Session("MaximumRecords"), True)
            DDIncAccntID.DataValueField = "ID"
            DDIncAccntID.DataTextField = "ActName"
            DDIncAccntID.DataBind()
            ' The blank item is added after binding so it ends up last; selecting it lets a record
            ' carry no account, and it is the item that fp_initializeControlValues and
            ' fp_fillControls select with SelectedValue "".
            DDIncAccntID.Items.Add("")
            DDIncAccntID.SelectedValue = ""

            ' The same query runs a second time to feed the expense list.
            DDExpnseAccntID.DataSource = gf_GetDataTable(Session("cnGlobal"), sSql, 0, 10, Session("MaximumRecords"), True)
            DDExpnseAccntID.DataValueField = "ID"
            DDExpnseAccntID.DataTextField = "ActName"
            DDExpnseAccntID.DataBind()
            DDExpnseAccntID.Items.Add("")
            DDExpnseAccntID.SelectedValue = ""

        Catch ex As Exception

        End Try
    End Sub

    Private Sub fp_SetBrowserCompatabilitySettings()

    End Sub

    ''' <summary>
    ''' Attaches client-side handlers. Each image button and its link get the same script, and
    ''' scripts ending in "return false" keep the control from posting back. The panels are hidden
    ''' at the end; HideControls shows one of them later.
    ''' </summary>
    Private Sub fp_setControlAttributes()
        'Set the attributes of the controls on the form.

        'Help buttons
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/activity_lists.htm',false);return false;")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/activity_lists.htm',false);return false;")
        cmdHelpEditPanel.Attributes.Add("onclick", "javascript:DisplayHelp('/Activity_Details.htm',false);return false;")
        lnkHelpEditPanel.Attributes.Add("onclick", "javascript:DisplayHelp('/Activity_Details.htm',false);return false;")

        'Change Button
        cmdChange.Attributes.Add("onclick", "javascript:OpenBatchScreen('../Activity/ActivityCodesBatchChange.aspx?AIDs=' + escape(document.getElementById('hidSelectedRow').value),'ActivityCodesBatchChange',550,300,0); return false;")
        lnkChange.Attributes.Add("onclick", "javascript:OpenBatchScreen('../Activity/ActivityCodesBatchChange.aspx?AIDs=' + escape(document.getElementById('hidSelectedRow').value),'ActivityCodesBatchChange',550,300,0); return false;")

        'Group Button
        cmdGroup.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups/GroupingMain.aspx?VWBY=Activity','Activity','status=0,top=230,left=212,toolbar=0,height=700,scrollbars=0,resizable=0, width=805');Nwnd.focus();return false;")
        lnkGroup.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups/GroupingMain.aspx?VWBY=Activity','Activity','status=0,top=230,left=212,toolbar=0,height=700,scrollbars=0,resizable=0, width=805');Nwnd.focus();return false;")

        'Money fields
        txtactcostrate.Attributes.Add("onfocus", "javascript:Focused(this)")
        ' Money fields pass the rate decimal places to RatesEdited; the hours and tax fields
        ' further down call it with the field name only.
        txtactcostrate.Attributes.Add("onblur", "javascript:RatesEdited('txtactcostrate','" & gs_DecimalPlacesForRates & "');")
        txtactcostrate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")


        txtactbillrate.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtactbillrate.Attributes.Add("onblur", "javascript:RatesEdited('txtactbillrate','" & gs_DecimalPlacesForRates & "');")
        txtactbillrate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        txtactotbillrate.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtactotbillrate.Attributes.Add("onblur", "javascript:RatesEdited('txtactotbillrate','" & gs_DecimalPlacesForRates & "');")
        txtactotbillrate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        'Group List
        txtActivityDefaultGroup.Attributes.Add("onkeyup", "javascript:skipWarning='true';GetItems(this,event,'ActivityGroupDataTable','false');")
        txtActivityDefaultGroup.Attributes.Add("autocomplete", "off")
        txtActivityDefaultGroup.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtActivityDefaultGroup')")
        ' The list window is told, through reqtextbxName, which text box to write the chosen group
        ' into.
        imgLstDefaultGroup.Attributes.Add("OnClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=7&ReqObj=0&reqtextbxName=txtActivityDefaultGroup" & _
                           "&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")


        'Min time entry
        txtminhrs.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtminhrs.Attributes.Add("onblur", "javascript:RatesEdited('txtminhrs');")
        txtminhrs.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        txtactrat1.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtactrat1.Attributes.Add("onblur", "javascript:RatesEdited('txtactrat1');")
        txtactrat1.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        txtactrat2.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtactrat2.Attributes.Add("onblur", "javascript:RatesEdited('txtactrat2');")
        txtactrat2.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        txtactrate3.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtactrate3.Attributes.Add("onblur", "javascript:RatesEdited('txtactrate3');")
        txtactrate3.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        ' Text fields pass through CleanString when focus leaves them; the memo uses its own
        ' cleaner and key filter.
        txtactcode.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtactsub.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtactdesc.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtactmemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")

        txtactcode.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtactsub.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtactdesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtactmemo.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")


        'FindText
        txtFind.Attributes.Add("onclick", "javascript:changeColor(this);")
        txtFind.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtFind.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        ' Replaced during the first load by the "Search Item.." placeholder and then by the saved
        ' search text.
        txtFind.Text = "Search ID"
        txtFind.ForeColor = System.Drawing.Color.LightGray

        'Text Control clear out the illegal charaters
        TxtOther1.Attributes.Add("onblur", "javascript:CleanString(this)")
        TxtOther2.Attributes.Add("onblur", "javascript:CleanString(this)")
        TxtOther3.Attributes.Add("onblur", "javascript:CleanString(this)")

        'Time stamp
        memoTimeStamp.Attributes.Add("OnClick", "javascript:insertTimeStamp('txtactmemo','" & Session("ShortDateTimePattern") & "');")

        pnlTB.Style.Add("display", "none")
        pnlEditPanel.Style.Add("display", "none")

    End Sub

    ''' <summary>
    ''' Applies the session permission flags to the controls, and a denied read ends the response.
    ''' It runs on the first load and again from SetGridEditMode, so buttons enabled there are
    ''' disabled again where permission is denied. Delete permission is applied per row in
    ''' gridActivity_ItemDataBound instead.
    ''' </summary>
    Private Sub fp_ImplementSecurities()

        If Session("giAC_AllowRead") = False Then
            'disable issue with regards handheld devices
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        If Session("giAC_AllowUpdate") = False Then
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            cmdChange.Enabled = False
            lnkChange.Enabled = False
            ' Only the link's onclick is removed; the image button is disabled but keeps its
            ' script.
            lnkChange.Attributes.Remove("onclick")
        End If

        If Session("giAC_AllowDelete") = False Then
        End If

        ' Save only inserts, so without add permission both New and Save are disabled.
        If Session("giAC_AllowAddNew") = False Then
            cmdNew.Enabled = False
            lnkNew.Enabled = False
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        End If

        If Session("giAC_AllowPrint") = False Then
            cmdPrint.Enabled = False
            lnkPrint.Enabled = False
            cmdPrintEditPanel.Enabled = False
            lnkPrintEditPanel.Enabled = False
        End If

        ' Without bill and cost rate access, the rate fields, their labels and grid columns 10 and
        ' 11, which the header tooltips name CostRate and BillRate, are hidden.
        If Session("gi_AccesstoBRandCR") = False Then
            Label5.Visible = False
            Label6.Visible = False
            Label2.Visible = False
            txtactbillrate.Visible = False
            txtactcostrate.Visible = False
            txtactotbillrate.Visible = False
            gridActivity.Columns(10).Visible = False
            gridActivity.Columns(11).Visible = False
        End If
        'Implement Groups Related Securities
        If Session("giAC_ActivityGroupRead") = False Then

            cmdGroup.Enabled = False
            lnkGroup.Enabled = False
        End If
        ' The group controls change only when the flag exists; False also strips the image's
        ' onclick so the list window cannot be opened from it.
        If Not Session("giAC_ActivityGroupUpdate") Is Nothing Then
            If Session("giAC_ActivityGroupUpdate") = True Then
                txtActivityDefaultGroup.Enabled = True
                imgLstDefaultGroup.Enabled = True
            Else
                txtActivityDefaultGroup.Enabled = False
                imgLstDefaultGroup.Enabled = False
                imgLstDefaultGroup.Attributes.Remove("onclick")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets every permission flag to True, then, when security is on, clears each flag whose slot
    ''' in the user's security string is 0. Slots map as the code below shows: 0 read, 1 update, 2
    ''' delete, 3 add, 4 print, 5 to 9 the group rights, 10 bill and cost rate access, 11 employee
    ''' control.
    ''' </summary>
    Private Function fp_getUserSecurityActivity(ByVal UID As String) As Boolean

        Dim bRecordsExist As Boolean
        Dim Security_Item As Short
        Dim aSecurity(12) As Byte
        Session("giAC_AllowRead") = True
        Session("giAC_AllowUpdate") = True
        Session("giAC_AllowDelete") = True
        Session("giAC_AllowAddNew") = True
        Session("giAC_AllowPrint") = True
        Session("giAC_ActivityGroupRead") = True
        Session("giAC_ActivityGroupUpdate") = True
        Session("giAC_AllowGroupDelete") = True
        Session("giAC_ActivityGroupAddNew") = True
        Session("giAC_AllowGroupPrint") = True
        Session("gi_AccesstoBRandCR") = True
        Session("giAC_SkipEmployeeControl") = True

        Dim sSettings1 As String
        Dim ix As Short
        ' Thirteen slots, each defaulting to 1 (the "1" string converts to Byte 1), so slots
        ' missing from the string keep their permission.
        For ix = 0 To 12
            aSecurity(ix) = "1"
        Next
        sSettings1 = gf_GetSecuritySettings(1, Session("gs_UserID"), Session("cnGlobal"))

        ' Each empty slot "||" becomes "|1|"; Replace does not reuse a matched bar, so it is
        ' repeated. Example: "1|||0" becomes "1|1||0" and then "1|1|1|0".
        sSettings1 = sSettings1.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' Reads every second character starting at 0, which assumes single-digit values separated
        ' by one-character delimiters: "1|0|1" gives slot 0 = 1, slot 1 = 0, slot 2 = 1, so update
        ' is denied.
        For ix = 0 To Len(Trim(sSettings1)) - 1 Step 2
            ' The slot is set to 1 first, so a non-digit character keeps the permission when CByte
            ' fails; past slot 12 both assignments throw and are ignored.
            Try
                aSecurity(Security_Item) = "1"
            Catch
            End Try
            Try
                aSecurity(Security_Item) = CByte(sSettings1.Substring(ix, 1))
            Catch
            End Try
            Security_Item = Security_Item + 1
        Next

        ' With security off every flag keeps the True set at the top.
        If Session("gb_SecurityOn") = True Then
            If aSecurity(0) = 0 Then
                Session("giAC_AllowRead") = False
            End If

            If aSecurity(1) = 0 Then
                Session("giAC_AllowUpdate") = False
            End If

            If aSecurity(2) = 0 Then
                Session("giAC_AllowDelete") = False
            End If

            If aSecurity(3) = 0 Then
                Session("giAC_AllowAddNew") = False
            End If

            If aSecurity(4) = 0 Then
                Session("giAC_AllowPrint") = False
            End If
            'Group Related Securities
            If aSecurity(5) = 0 Then
                Session("giAC_ActivityGroupRead") = False
            End If
            If aSecurity(6) = 0 Then
                Session("giAC_ActivityGroupUpdate") = False
            End If
            If aSecurity(7) = 0 Then
                Session("giAC_AllowGroupDelete") = False
            End If
            If aSecurity(8) = 0 Then
                Session("giAC_ActivityGroupAddNew") = False
            End If
            If aSecurity(9) = 0 Then
                Session("giAC_AllowGroupPrint") = False
            End If

            If aSecurity(10) = 0 Then
                Session("gi_AccesstoBRandCR") = False
            End If

            ' add/update Activity without control setting if users are less than 5
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                Session("giAC_SkipEmployeeControl") = True
            Else
                If aSecurity(11) = 0 Then
                    Session("giAC_SkipEmployeeControl") = False
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Disables Save and Cancel, and the group controls when group read is denied.
    ''' </summary>
    Private Sub HideShowControls()
        If Session("giAC_ActivityGroupRead") = False Then
            cmdGroup.Enabled = False
            lnkGroup.Enabled = False

        End If

        cmdSave.Enabled = False
        lnkSave.Enabled = False
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False

    End Sub

    ''' <summary>
    ''' Loads captions and field types for the Tax and Other fields from CustomLabel rows of
    ''' 'Activity Code'. Defaults are set first so missing rows leave usable values, field names are
    ''' compared upper-cased, and each Other field's UIType goes to ViewState. Any error is
    ''' swallowed, keeping the defaults.
    ''' </summary>
    Private Sub fp_GetActivityCodeCustomLabel()
        Dim oReader As OleDbDataReader = Nothing
        Dim lcmdIDField As OleDbCommand = Nothing
        Dim lsSql As String = String.Empty

        Session("AC_CustomLabel_1") = "Tax1"
        Session("AC_CustomLabel_2") = "Tax2"
        Session("AC_CustomLabel_3") = "Tax3"

        Session("Other1TypeActivityCds") = ""
        Session("Other2TypeActivityCds") = ""
        Session("Other3TypeActivityCds") = ""
        Session("Activity_CustomLabel_Other1") = ""
        Session("Activity_CustomLabel_Other2") = ""
        Session("Activity_CustomLabel_Other3") = ""
        lsSql = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType,UIType FROM CustomLabel WHERE cTableName = 'Activity Code'"
        ' The command runs on the shared session connection, which ExecuteReader needs already
        ' open; this method does not open or close it.
        lcmdIDField = New OleDbCommand(lsSql, Session("cnGlobal"))
        Try
            oReader = lcmdIDField.ExecuteReader()

            While oReader.Read()
                Select Case CStr(oReader.Item("cFieldName")).ToUpper

                    Case "OTHER1"
                        If Not IsDBNull((oReader.Item("cFieldCaption"))) Then
                            Session("Activity_CustomLabel_Other1") = oReader.Item("cFieldCaption")
                        End If
                        ' Concatenating with "" turns a DBNull field type into an empty string.
                        Session("Other1TypeActivityCds") = oReader.Item("cFieldType") & ""
                        'storing UITYPE in viewstate
                        Me.ViewState("UITypeOther1") = oReader.Item("UIType") & ""

                    Case "OTHER2"
                        If Not IsDBNull((oReader.Item("cFieldCaption"))) Then
                            Session("Activity_CustomLabel_Other2") = oReader.Item("cFieldCaption")
                        End If
                        Session("Other2TypeActivityCds") = (oReader.Item("cFieldType")) & ""
                        'storing UITYPE in viewstate
                        Me.ViewState("UITypeOther2") = oReader.Item("UIType") & ""

                    Case "OTHER3"
                        If Not IsDBNull((oReader.Item("cFieldCaption"))) Then
                            Session("Activity_CustomLabel_Other3") = oReader.Item("cFieldCaption")
                        End If
                        Session("Other3TypeActivityCds") = (oReader.Item("cFieldType")) & ""
                        'storing UITYPE in viewstate
                        Me.ViewState("UITypeOther3") = oReader.Item("UIType") & ""

                    Case "TAX1"
                        If Not IsDBNull((oReader.Item("cFieldCaption"))) Then
                            Session("AC_CustomLabel_1") = oReader.Item("cFieldCaption")
                        End If
                    Case "TAX2"
                        If Not IsDBNull((oReader.Item("cFieldCaption"))) Then
                            Session("AC_CustomLabel_2") = oReader.Item("cFieldCaption")
                        End If
                    Case "TAX3"
                        If Not IsDBNull((oReader.Item("cFieldCaption"))) Then
                            Session("AC_CustomLabel_3") = oReader.Item("cFieldCaption")
                        End If

                End Select
            End While


        Catch ex As Exception

        Finally
            ' Closing the reader frees the connection for the next command, since an OleDb
            ' connection allows one open reader.
            If oReader IsNot Nothing Then oReader.Close()
            oReader = Nothing
            lcmdIDField.Dispose()
            lcmdIDField = Nothing
            lsSql = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Copies the loaded captions to the labels, adding ":" to non-blank ones; blank Other captions
    ''' leave the labels' existing text. Grid headers 7 to 9 take the tax captions even when blank,
    ''' and the change link becomes "&lt;label&gt; Change", for example "Task Change".
    ''' </summary>
    Private Sub fp_DisplayActivityCustomLabels()
        Try
            If Session("Activity_CustomLabel_Other1") & "" <> "" Then
                Lbl1Other1.Text = CStr(Session("Activity_CustomLabel_Other1") & ":")
            End If

            If Session("Activity_CustomLabel_Other2") & "" <> "" Then
                Lbl1Other2.Text = CStr(Session("Activity_CustomLabel_Other2") & ":")
            End If

            If Session("Activity_CustomLabel_Other3") & "" <> "" Then
                Lbl1Other3.Text = CStr(Session("Activity_CustomLabel_Other3") & ":")
            End If

            If Trim(CStr((Session("AC_CustomLabel_1") & ""))) <> "" Then
                lbtax1.Text = CStr(Session("AC_CustomLabel_1") & ":")
            End If
            gridActivity.Columns(7).HeaderText = CStr(Session("AC_CustomLabel_1"))
            If Trim(CStr((Session("AC_CustomLabel_2") & ""))) <> "" Then
                lbtax2.Text = CStr(Session("AC_CustomLabel_2") & ":")
            End If
            gridActivity.Columns(8).HeaderText = CStr(Session("AC_CustomLabel_2"))
            If Trim(CStr((Session("AC_CustomLabel_3") & ""))) <> "" Then
                lbtax3.Text = CStr(Session("AC_CustomLabel_3") & ":")
            End If
            gridActivity.Columns(9).HeaderText = CStr(Session("AC_CustomLabel_3"))
            If Session("Activity_CustomLabel") & "" <> "" Then
                lnkChange.Text = CStr(Session("Activity_CustomLabel") & " " & "Change")
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Binds one page using custom paging: a COUNT query sets VirtualItemCount and gf_GetDataTable
    ''' fetches page pPageNumber at the dropdown's page size. When employee control applies
    ''' (security on, not skipped, user not SUPERVISOR), an inner join limits rows to IDs linked to
    ''' the user in EmployeeControl. ActivityStatus 0 adds " WHERE IsInActive=0 "; anything else
    ''' adds no filter.
    ''' </summary>
    Private Sub BindGrid(Optional ByVal sortfield As String = "ORDER BY ActivityID;", Optional ByVal pPageNumber As Integer = 0)
        Try
            Dim dT As New DataTable
            Dim lsSQL As Object
            Dim lsListSQL As String = String.Empty
            Dim strWhereClause As String = String.Empty
            Dim strCntWhere As String = String.Empty

            'add Where clause status filter here...
            If Session("ActivityStatus") = 0 Then

                ' The same three-part condition and join appear in gridActivity_SortCommand,
                ' cmdFind_Click and fp_saveRecord; a change to one needs the same change in the
                ' others.
                If Session("giAC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    strCntWhere += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE " &
                                " " & "ControlType" & " = 2 AND EmployeeControl." &
                                "EmployeeID" & " = '" & Session("gs_UserID") & "') EC "
                    strCntWhere += ("ON " & "Activity" & "." & "ActivityID" & " = EC." & "ControlID" & " ")
                End If

                ' Example for a restricted user: "SELECT COUNT(ActivityID) FROM Activity INNER
                ' JOIN (...) EC ON Activity.ActivityID = EC.ControlID  WHERE IsInActive=0 ".
                strCntWhere += " WHERE IsInActive=" & (Session("ActivityStatus") & " ")
                strWhereClause = strCntWhere
                ' The sort clause is appended as given: the default ends in ";",
                ' Session("fs_OrderBy_AC") does not, and a missing session value arrives through
                ' CStr as "", so rows come back without ORDER BY.
                lsListSQL = lsListSQL & strWhereClause & sortfield
            Else
                If Session("giAC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    strCntWhere += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE " &
                                " " & "ControlType" & " = 2 AND EmployeeControl." &
                                "EmployeeID" & " = '" & Session("gs_UserID") & "') EC "
                    strCntWhere += ("ON " & "Activity" & "." & "ActivityID" & " = EC." & "ControlID" & " ")
                End If

                strWhereClause = strCntWhere
                lsListSQL = lsListSQL & strWhereClause & sortfield
            End If

            ' Uses the same join and filter as the row query, so the pager's total matches the
            ' rows listed.
            lsSQL = gf_ExecuteQueryScalar("SELECT COUNT(ActivityID) FROM Activity " & strWhereClause, Session("cnGlobal"))

            ' An empty scalar result is treated as zero records.
            If lsSQL <> "" Then
                Me.gridActivity.VirtualItemCount = CInt(lsSQL)
            Else
                Me.gridActivity.VirtualItemCount = 0
            End If
            ' Page size and current page index are set before binding so the pager matches the
            ' fetched page.
            Me.gridActivity.PageSize = CInt(ddRows.SelectedValue)
            Me.gridActivity.CurrentPageIndex = pPageNumber
            dT = gf_GetDataTable(Session("cnGlobal"), "SELECT * FROM Activity " & lsListSQL,
                 CShort(pPageNumber), CShort(ddRows.SelectedValue), fs_MaxRecords)
            Me.gridActivity.DataSource = dT
            Me.gridActivity.DataBind()


        Catch ex As Exception
            ' The Finally block still runs after this Return, hiding the grid when no rows were
            ' bound.
            Return

        Finally
            If gridActivity.Items.Count > 0 Then
                gridActivity.Visible = True
            Else
                gridActivity.Visible = False
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Leaves in-grid edit mode and rebinds page 0 in the default ActivityID order.
    ''' </summary>
    Sub ItemsGrid_Cancel(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridActivity.CancelCommand
        gridActivity.EditItemIndex = -1
        BindGrid()

    End Sub

    ''' <summary>
    ''' If no row's column 1 matches ActID, iSelectIndex keeps its default 0, so the first row comes
    ''' back just as for a match on row 0. grdItmCount must not exceed gridActivity.Items.Count.
    ''' </summary>
    Public Function fp_setSelectedIndex(ByVal grdItmCount As Integer, ByVal ActID As String) As Integer

        'This Function gets the total number of rows in the grid being displayed and
        ' it compares the ID that is passed with each row in the grid .
        '. once it finds the ID it returns the index of the row.


        Dim iCntr As Integer
        Dim iSelectIndex As Integer

        For iCntr = 0 To grdItmCount - 1
            If ActID = gridActivity.Items(iCntr).Cells(1).Text Then
                iSelectIndex = iCntr
                Exit For

            End If
        Next

        Return iSelectIndex

    End Function

    ''' <summary>
    ''' Defaults for a new record: text cleared, taxes from the global tax settings, rates and
    ''' minimum hours "0", group "ALL". SelectedValue throws ArgumentOutOfRangeException for a value
    ''' not in the list, which the Try absorbs if the combos lack the blank item.
    ''' </summary>
    Private Sub fp_initializeControlValues()

        txtactcode.Text = ""
        txtactsub.Text = ""
        txtactdesc.Text = ""
        Try
            DDIncAccntID.SelectedValue = "" 'Get the account with this ID and start in combobox
            DDExpnseAccntID.SelectedValue = ""

        Catch ex As Exception

        End Try

        txtactmemo.Text = ""
        txtactrat1.Text = CStr(Session("AC_RateTax1"))
        txtactrat2.Text = CStr(Session("AC_RateTax2"))
        txtactrate3.Text = CStr(Session("AC_RateTax3"))

        txtactcostrate.Text = "0"
        txtactbillrate.Text = "0"
        txtactotbillrate.Text = "0"
        txtminhrs.Text = "0"
        'other fields
        TxtOther1.Text = ""
        TxtOther2.Text = ""
        TxtOther3.Text = ""
        txtActivityDefaultGroup.Text = "ALL"
    End Sub

    Private Sub fp_DisposeSessionVariables()
        'This function diposes the session variables used in this form . ie sometimes some variables 
        'do not get disposed of properly whereby when something is selected in combo box or selected in gris , 
        'it displayes the first record inspite of the combo box index being changed , or the first row of grid being selected. 
        'This is done as a safety measure.

        Session("ActivityCode") = Nothing
        Session("ActivitySub") = Nothing
        Session("ActivityDescription") = Nothing
        Session("Tax1_Rate") = Nothing
        Session("Tax2_Rate") = Nothing
        Session("Tax3_Rate") = Nothing
        Session("AC_CostRate") = Nothing
        Session("AC_BillRate") = Nothing
        'Over Time Bill Rate
        Session("AC_OTBillRate") = Nothing
        Session("AC_MinHours") = Nothing
        Session("AC_Memo") = Nothing
        Session("ActivityBillable") = Nothing
        Session("IsInActive") = Nothing

        ' The sort, SQL and record-limit keys kept by gridActivity_SortCommand and cmdFind_Click
        ' start empty on the next visit.
        Session("fs_LastSortOrder_AC") = Nothing
        Session("SortField_AC") = Nothing
        Session("MaximumRecords_AC") = Nothing
        Session("fs_sSQL_AC") = Nothing
        Session("fs_OrderBy_AC") = Nothing
        Session("giAC_AllowAddNew") = Nothing
        Session("giAC_AllowPrint") = Nothing

        Session("giAC_ActivityGroupRead") = Nothing
        Session("giAC_ActivityGroupUpdate") = Nothing
        Session("giAC_AllowGroupDelete") = Nothing
        Session("giAC_ActivityGroupAddNew") = Nothing
        Session("giAC_AllowGroupPrint") = Nothing

        Session("gi_AccesstoBRandCR") = Nothing
        Session("AC_CustomLabel_1") = Nothing
        Session("AC_CustomLabel_2") = Nothing
        Session("AC_CustomLabel_3") = Nothing

        Session("ActivityIncomeaccountid") = Nothing
        Session("ActivityExpenseaccountid") = Nothing
    End Sub


#End Region

#Region " Control Handles"

    ''' <summary>
    ''' The search text is saved before the session keys are cleared; it needs Session("cnGlobal")
    ''' and gs_UserID, neither of which fp_DisposeSessionVariables clears. After On Error Resume
    ''' Next a failing cleanup step is skipped and the logout script is still registered.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        'save last user input display settings.

        fp_SaveDisplaySettings()

        On Error Resume Next
        Me.MaintainScrollPositionOnPostBack = False

        fp_DisposeSessionVariables()

        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")

    End Sub

    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        ' The link reuses the image handler with no arguments; cmdClose_Click does not read them.
        cmdClose_Click(Nothing, Nothing)
    End Sub


    Private Sub cmdedit_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)


    End Sub

    ''' <summary>
    ''' Loads the current record into Session keys for fp_fillControls. Without a query-string ID a
    ''' grid selection is required, otherwise an alert is registered and nothing loads. Each column
    ''' is concatenated with "" so DBNull becomes "", while a null DefaultGroupID, ActivityBillable
    ''' or IsInActive leaves the previous text or session value in place. DefaultGroupID goes
    ''' straight to its text box. Errors are swallowed.
    ''' </summary>
    Private Sub fp_UpdateSessionVars()
        Dim oReader As OleDbDataReader
        Dim cmdIDField As OleDbCommand
        Dim lsSql As String

        Try

            Dim ls_ID As String = ""

            If Request.QueryString("ActivityID") Is Nothing Then
                If gridActivity.SelectedIndex < 0 Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> alert('Select the record from grid'); </script>")
                    Exit Sub
                End If
            End If

            ' Example: opened with ?ActivityID=GEN:VAC and no selection, the ID is "GEN:VAC"; once
            ' a row is selected its column-1 value wins.
            If Request.QueryString("ActivityID") Is Nothing OrElse gridActivity.SelectedIndex >= 0 Then
                ls_ID = gridActivity.SelectedItem.Cells(1).Text.Trim
            Else
                ls_ID = Request.QueryString("ActivityID")
            End If

            lsSql = "SELECT * FROM Activity WHERE ActivityID = ?;"

            cmdIDField = New OleDbCommand(lsSql, Session("CnGlobal"))
            ' OleDb binds ? markers by position; the parameter name is not used for matching.
            cmdIDField.Parameters.AddWithValue("@ActivityID", ls_ID)
            oReader = cmdIDField.ExecuteReader()

            While oReader.Read()

                Session("ActivityID") = (oReader.Item("ActivityID") & "")
                Session("ActivityCode") = (oReader.Item("ActivityCode") & "")
                Session("ActivitySub") = (oReader.Item("ActivitySub") & "")
                Session("ActivityDescription") = (oReader.Item("ActivityDescription") & "")
                Session("ActivityIncomeaccountid") = (oReader.Item("incomeaccountid") & "")
                Session("ActivityExpenseaccountid") = (oReader.Item("expenseaccountid") & "")
                Session("ActivityOther1") = (oReader.Item("Other1") & "")
                Session("ActivityOther2") = (oReader.Item("Other2") & "")
                Session("ActivityOther3") = (oReader.Item("Other3") & "")
                Session("Tax1_Rate") = (oReader.Item("Tax1_Rate") & "")
                Session("Tax2_Rate") = (oReader.Item("Tax2_Rate") & "")
                Session("Tax3_Rate") = (oReader.Item("Tax3_Rate") & "")
                Session("AC_CostRate") = (oReader.Item("AC_CostRate") & "")
                Session("AC_BillRate") = (oReader.Item("AC_BillRate") & "")
                'Over Time Bill Rate
                Session("AC_OTBillRate") = (oReader.Item("OTBR") & "")
                Session("AC_MinHours") = (oReader.Item("AC_MinHours") & "")
                Session("AC_Memo") = (oReader.Item("AC_Memo") & "")
                If Not IsDBNull(oReader.Item("DefaultGroupID")) Then
                    txtActivityDefaultGroup.Text = CStr(oReader.Item("DefaultGroupID") & "")
                End If
                If Not IsDBNull(oReader.Item("ActivityBillable")) Then
                    ' CBool(-1) & "" stores "True"; 0 stores "False".
                    Session("ActivityBillable") = CBool((oReader.Item("ActivityBillable"))) & ""
                End If
                If Not IsDBNull(oReader.Item("IsInActive")) Then
                    Session("IsInActive") = CBool((oReader.Item("IsInActive"))) & ""
                End If

            End While
            oReader.Close()
            oReader = Nothing

        Catch ex As Exception

        End Try
    End Sub

    Private Sub fp_fillControls()
        'This function fills in the controls on the Activity 
        'This function is called during Selected Index Change Event Procedure of combo
        Dim sAcctID As String

        ' Reads the Session keys written by fp_UpdateSessionVars, so that method must run first
        ' for the current record.
        txtactcode.Text = CStr(Session("ActivityCode"))
        txtactsub.Text = CStr(Session("ActivitySub"))

        txtactdesc.Text = CStr(Session("ActivityDescription"))
        DDIncAccntID.SelectedIndex = -1 'Get the account with this ID and start in combobox
        DDExpnseAccntID.SelectedIndex = -1

        Try
            ' The combos are rebuilt, then a stored account ID goes through
            ' gf_HandleMissingComboItem, while an empty ID selects the blank item.
            fp_FillAccountCombos()
            sAcctID = CStr(Session("ActivityIncomeaccountid"))

            If sAcctID <> "" Then
                gf_HandleMissingComboItem(DDIncAccntID, sAcctID)
            Else
                DDIncAccntID.SelectedValue = CStr(Session("ActivityIncomeaccountid"))
            End If

            'Get the account for Expense Account ID        
            sAcctID = CStr(Session("ActivityExpenseaccountid"))

            If sAcctID <> "" Then
                gf_HandleMissingComboItem(DDExpnseAccntID, sAcctID)
            Else
                DDExpnseAccntID.SelectedValue = CStr(Session("ActivityExpenseaccountid"))
            End If

        Catch ex As Exception

        End Try

        TxtOther1.Text = CStr(Session("ActivityOther1"))
        TxtOther2.Text = CStr(Session("ActivityOther2"))
        TxtOther3.Text = CStr(Session("ActivityOther3"))
        txtactrat1.Text = CStr(Session("Tax1_Rate"))
        txtactrat2.Text = CStr(Session("Tax2_Rate"))
        txtactrate3.Text = CStr(Session("Tax3_Rate"))


        txtactcostrate.Text = CStr(Session("AC_CostRate"))


        txtactbillrate.Text = CStr(Session("AC_BillRate"))
        'Over Time Bill Rate
        If Not Session("AC_OTBillRate") Is Nothing Then
            If Session("AC_OTBillRate").ToString() <> "" Then
                txtactotbillrate.Text = CStr(Session("AC_OTBillRate"))
            Else
                txtactotbillrate.Text = "0"
            End If
        Else
            txtactotbillrate.Text = "0"
        End If

        txtminhrs.Text = CStr(Session("AC_MinHours"))

        ' The stored memo passes through CRTF2Text before display.
        txtactmemo.Text = CRTF2Text(CStr(Session("AC_Memo") & ""))

        ' CBool of the "True"/"False" strings from fp_UpdateSessionVars; a missing key converts to
        ' False.
        chkBillable.Checked = CBool(Session("ActivityBillable"))
        chkinactive.Checked = CBool(Session("IsInActive"))

    End Sub

    Protected Sub gridActivity_EditCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridActivity.EditCommand

        ' SetGridEditMode calls fp_UpdateSessionVars and fp_fillControls itself, so on this path
        ' the record is read twice.
        fp_UpdateSessionVars()
        fp_fillControls()
        SetGridEditMode()

    End Sub
    Private Sub gridActivity_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridActivity.Init
        ' Applies decimal formatting to the cost and bill rate columns during Init, before any
        ' binding.
        Dim adecColumns() As Object = {gridActivity.Columns(10), gridActivity.Columns(11)}
        Dim asButtonColumnNames() As Object = {"Rate", "Rate"}
        gf_ApplyDecimalFormatterToGridColumn(adecColumns, asButtonColumnNames)

    End Sub
    ' This function assigns a command argument (SelectRow or DeleteRow) to each item in the datagrid
    Protected Sub gridActivity_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridActivity.ItemCommand

        ' DataGrid raises ItemCommand before SelectedIndexChanged for a Select command, so the
        ' action stored here is what gridActivity_SelectedIndexChanged reads. The value stays in
        ' ViewState until the next command replaces it.
        Select Case e.CommandArgument.ToString
            Case "SelectRow"
                Me.ViewState("action") = "Select"

            Case "DeleteRow"
                Me.ViewState("action") = "Delete"

        End Select

    End Sub

    'This function fills the tooltips for the header columns of the grid

    Private Sub gridActivity_ItemCreated(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridActivity.ItemCreated
        ' Header tooltips by cell position; cells 10 and 11 are the rate columns that
        ' fp_ImplementSecurities can hide.
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(4).ToolTip = CStr(Session("Activity_CustomLabel") & "ID")
            e.Item.Cells(5).ToolTip = "Description"
            e.Item.Cells(6).ToolTip = "Billable"
            e.Item.Cells(10).ToolTip = "CostRate"
            e.Item.Cells(11).ToolTip = "BillRate"
        End If

    End Sub
    ''' <summary>
    ''' This event fires when each item is bound in the grid.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e">.ListItemType value makes accessible detailed information about the event. </param>
    ''' <remarks>Adds the row select scripts and shows inactive rows in gray.
    ''' </remarks>

    Protected Sub gridActivity_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridActivity.ItemDataBound

        ' Each data row passes its delete-image ClientID and column-1 ID to SaveSelectedIds on
        ' click and on hover, the last argument being true for hover. JavaScriptStringEncode
        ' escapes the ID, so an apostrophe in it cannot close the script string.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            'To Select (Highlight) Rows
            e.Item.Attributes.Add("onclick", "javascript:SaveSelectedIds('" & _
                       (CType(e.Item.FindControl("imgDeleteButton"), WebControls.Image)).ClientID & "','" & System.Web.HttpUtility.JavaScriptStringEncode(e.Item.Cells(1).Text) & "',event,false);")
            e.Item.Attributes.Add("onmouseover", "javascript:SaveSelectedIds('" & _
                        (CType(e.Item.FindControl("imgDeleteButton"), WebControls.Image)).ClientID & "','" & System.Web.HttpUtility.JavaScriptStringEncode(e.Item.Cells(1).Text) & "',event,true);")
            e.Item.Style("cursor") = "hand" 'To display hand cursor on mouse over (on supported browsers)
            e.Item.ToolTip = "Click to select multiple rows or use CTRL+hover to select rows in a sequence"

            ' The delete cell follows the delete permission; a missing flag converts to False.
            e.Item.Cells(17).Enabled = CBool(Session("giAC_AllowDelete"))

        End If
        ' Column 14 shows "Yes" for inactive records; those rows get an "Inactive" tooltip in
        ' place of the selection hint.
        If e.Item.Cells(14).Text = "Yes" Then
            e.Item.ToolTip = "Inactive" ' For Inactive row show related tooltips with row 
            e.Item.ForeColor = Drawing.Color.FromArgb(0, 128, 128, 128) ' display the text (and row) in gray.
        End If

    End Sub
    Protected Sub gridActivity_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridActivity.PageIndexChanged
        Try
            ' Rebinds the new page with the stored ORDER BY and clears the selection, because row
            ' indexes now refer to a different page.
            gridActivity.CurrentPageIndex = e.NewPageIndex
            BindGrid(CStr(Session("fs_OrderBy_AC")), e.NewPageIndex)
            gridActivity.SelectedIndex = -1
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Switches the edit panel to update mode: Save off, Update and New by permission, Cancel on.
    ''' The record is then reloaded and fp_ImplementSecurities reapplied, so anything the
    ''' permissions deny is disabled again. Errors are swallowed.
    ''' </summary>
    Private Sub SetGridEditMode()
        Try

            cmdSave.Enabled = False
            lnkSave.Enabled = False
            cmdUpdate.Enabled = CBool(Session("giAC_AllowUpdate"))
            lnkUpdate.Enabled = CBool(Session("giAC_AllowUpdate"))
            cmdCancel.Enabled = True
            lnkCancel.Enabled = True
            cmdNew.Enabled = CBool(Session("giAC_AllowAddNew"))
            lnkNew.Enabled = CBool(Session("giAC_AllowAddNew"))

            ' Code and Sub are locked because ActivityID is built from them as "code:sub", and
            ' fp_UpdateRecord neither writes these columns nor changes the key.
            txtactcode.Enabled = False
            txtactsub.Enabled = False
            txtactdesc.Focus()

            fp_UpdateSessionVars()
            fp_fillControls()
            fp_ImplementSecurities()
        Catch ex As Exception

        End Try


    End Sub

    Protected Sub gridActivity_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridActivity.PreRender

        gp_SpanDataGridFooter(Me.gridActivity)

    End Sub

    ''' <summary>
    ''' Handles both grid commands by ViewState("action"). Delete shows the confirmation panel,
    ''' disables the grid and action strip, and counts TimeEntry rows for the ID; cmdPnlOk_Click
    ''' deletes only when that stored count is zero. Any other action opens the record in the edit
    ''' panel.
    ''' </summary>
    Private Sub gridActivity_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridActivity.SelectedIndexChanged

        Dim iTECount As Integer
        Me.ViewState("Ac_mode") = "Edit"

        If Me.ViewState("action") = "Delete" Then
            PanelAlert.Visible = True
            Me.pnlactionstrip.Enabled = False
            gridActivity.Enabled = False

            Dim cmdAcount As OleDbCommand
            Dim ls_ID As String = ""
            If Request.QueryString("ActivityID") Is Nothing OrElse gridActivity.SelectedIndex >= 0 Then
                ls_ID = gridActivity.SelectedItem.Cells(1).Text.Trim
            Else
                ls_ID = Request.QueryString("ActivityID")
            End If
            cmdAcount = New OleDbCommand("Select COUNT(ActivityID) FROM TimeEntry  where ActivityID=?;", Session("cnGlobal"))
            cmdAcount.Parameters.AddWithValue("@ActivityID", ls_ID)

            Try

                ' ExecuteScalar runs twice, once for the null test and once for the value. If the
                ' query throws, iTECount stays 0 and ViewState keeps its earlier count.
                If Not IsDBNull(cmdAcount.ExecuteScalar()) Then
                    iTECount = cmdAcount.ExecuteScalar()
                    Me.ViewState("TEActivityCount") = iTECount
                End If

            Catch
            Finally
                cmdAcount.Dispose()
            End Try

            If iTECount > 0 Then
                ' Built from the two session labels, for example "You have used this Activity in
                ' Time Entry." followed by the advice line.
                lblTextDesc.Text = "You have used this " & Session("Activity_CustomLabel") & " in " & Session("TECustomLabel") & ". " & vbCrLf & "You cannot delete it. We recommend marking it as inactive."
            Else
                lblTextDesc.Text = "Are you sure you want to delete the selected record?"
            End If
        Else
            ' Order: show the edit panel, load and fill the record, then set the attachment
            ' tooltip for the selected row.
            HideControls("Hide Grid")
            SetGridEditMode()
            fp_GetCount_Attachments()

        End If

    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_saveRecord()
    End Sub

    Private Function ff_GeneralRequiredFieldsExists() As Boolean

        ' Code and description are required; Sub may be blank, which gives an ID such as "GEN:".
        If txtactcode.Text.Trim = "" Or txtactdesc.Text.Trim = "" Then
            ' The alert is registered as a script block, so it appears when the returned page
            ' loads.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> alert('Activity Code and Description are required fields.'); </script>")
            Return False
        Else
            Return True ' all general required fields have been provided by the user
        End If

    End Function

    Private Function ff_IsDuplicateActID(ByVal NewActID As String) As Boolean
        Dim lcmd As OleDbCommand
        Dim cnGlobal As OleDbConnection = CType(Session("cnGlobal"), OleDbConnection)
        ' Counts rows holding the trimmed ID and registers an alert when one exists. On a query
        ' error the Catch has no Return, so the function gives its default False.
        lcmd = New OleDbCommand("SELECT Count(*) FROM Activity WHERE ActivityID=?", cnGlobal)
        lcmd.Parameters.AddWithValue("@ActivityID", Trim(NewActID))

        Try
            If lcmd.ExecuteScalar() > 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> alert('" & Session("Activity_CustomLabel") & "' +'ID already exists.' ); </script>")
                Return True
            End If
            Return False
        Catch ex As Exception

        Finally
            lcmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Resets the edit panel for a new record: Code and Sub editable, Save by add permission,
    ''' Update and New off, checkboxes cleared.
    ''' </summary>
    Private Sub fp_NewActivity()


        txtactcode.Enabled = True
        txtactsub.Enabled = True

        txtactcode.Focus()

        If Session("giAC_ActivityGroupRead") = True Then
            cmdGroup.Enabled = True
            lnkGroup.Enabled = True

        End If

        cmdSave.Enabled = CBool(Session("giAC_AllowAddNew"))
        lnkSave.Enabled = CBool(Session("giAC_AllowAddNew"))
        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False
        cmdCancel.Enabled = True
        lnkCancel.Enabled = True
        cmdNew.Enabled = False
        lnkNew.Enabled = False
        chkBillable.Checked = False
        chkinactive.Checked = False

        ' With no selection, the ID lookups elsewhere see no selected row until the user picks
        ' one.
        gridActivity.SelectedIndex = -1

        ' Combos are filled before fp_initializeControlValues so the blank item exists when it
        ' selects "".
        fp_FillAccountCombos()
        fp_initializeControlValues()

    End Sub
    '---------------------------------------------------
    ' Save a New record to Activity table
    '---------------------------------------------------
    Private Sub fp_saveRecord()
        Dim fs_User As String = String.Empty
        Try

            ' Checks run in order: required fields, duplicate ID, then the custom Other-field
            ' validation; any failure exits before the table is written.
            If Not ff_GeneralRequiredFieldsExists() Then Exit Sub

            ' The duplicate check uses the upper-cased form: code "Gen" and sub "vac" check
            ' "GEN:VAC", while the row is stored as "Gen:vac".
            If ff_IsDuplicateActID(txtactcode.Text.Trim.ToUpper & ":" & txtactsub.Text.Trim.ToUpper) Then
                Exit Sub
            End If

            If objCustomUIActivity.ValidateOtherFieldsForTypes(Me.Page) = False Then
                Exit Sub
            End If
            ' WHERE 1 = 2 returns no rows but the full column schema, giving an empty table whose
            ' new row the adapter will insert.
            Dim lsSql As String = "SELECT * FROM Activity WHERE 1 = 2 ;"
            Dim da As New OleDbDataAdapter(lsSql, CType(Session("cnGlobal"), OleDbConnection))
            Dim dt As New DataTable
            Dim cmdCB As OleDbCommandBuilder
            ' The command builder has to exist before da.Update so the adapter can generate the
            ' INSERT from the SELECT.
            cmdCB = New OleDbCommandBuilder(da)
            da.Fill(dt)
            Dim r As DataRow = dt.NewRow()

            fs_User = String.Empty

            fs_User = txtactcode.Text.Trim & ":" & txtactsub.Text.Trim
            r("ActivityID") = fs_User
            r("ActivityCode") = txtactcode.Text.Trim
            r("ActivitySub") = txtactsub.Text.Trim
            r("ActivityDescription") = txtactdesc.Text.Trim

            'Get Account IDs
            r("IncomeAccountID") = DDIncAccntID.SelectedValue
            r("ExpenseAccountID") = DDExpnseAccntID.SelectedValue


            r("Other1") = TxtOther1.Text.Replace("'", "")
            r("Other2") = TxtOther2.Text.Replace("'", "")
            r("Other3") = TxtOther3.Text.Replace("'", "")
            ' Tax rates are converted with gf_ConvertUSNumToGlobalDecimal, while the cost, bill,
            ' overtime and hours fields go in as raw text.
            r("Tax1_Rate") = gf_ConvertUSNumToGlobalDecimal(txtactrat1.Text.Trim)
            r("Tax2_Rate") = gf_ConvertUSNumToGlobalDecimal(txtactrat2.Text.Trim)
            r("Tax3_Rate") = gf_ConvertUSNumToGlobalDecimal(txtactrate3.Text.Trim)
            r("AC_CostRate") = txtactcostrate.Text.Trim
            r("AC_BillRate") = txtactbillrate.Text.Trim
            'Over Time Bill Rate
            r("OTBR") = txtactotbillrate.Text.Trim
            r("AC_MinHours") = txtminhrs.Text.Trim
            r("AC_Memo") = txtactmemo.Text.Trim

            If chkBillable.Checked Then
                ' -1 and 0 are the stored true and false values, the same pair BindGrid filters on
                ' and fp_UpdateRecord writes.
                r("ActivityBillable") = -1
            Else
                r("ActivityBillable") = 0
            End If

            If chkinactive.Checked Then
                r("IsInactive") = -1
            Else
                r("IsInactive") = 0

            End If

            ' LastUpdated is stored in UTC.
            r("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            ' A blank default group is stored, and shown, as "ALL".
            If txtActivityDefaultGroup.Text.Trim <> "" Then
                r("DefaultGroupID") = gf_ValidateConstraints(txtActivityDefaultGroup.Text.Trim, "String")
            Else
                txtActivityDefaultGroup.Text = "ALL"
                r("DefaultGroupID") = gf_ValidateConstraints(txtActivityDefaultGroup.Text.Trim, "String")
            End If

            dt.Rows.Add(r)
            da.Update(dt)

            ' After the insert the group tables are updated and, under the same employee-control
            ' condition as BindGrid, the new ID is linked to the current user so the restricted
            ' grid still lists it.
            gp_UpdateGroupTables(Session("cnGlobal"), CStr(fs_User), "Activity", Session("gs_DataProvider"))

            'Depending on users configration in regards to viewing,picking and deleting records for others 
            If Session("giAC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                fp_UpdateEmployeeControlTable(fs_User, "Activity")
            End If

            BindGrid()

            WriteToEventLogFile(Session("gs_UserID").ToString, "Activity", "New", txtactcode.Text)

            cmdSave.Enabled = False
            lnkSave.Enabled = False

            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data saved successfully','MID'); </script>")
            ' fp_NewActivity re-enables Code and Sub right after, so the panel ends ready for
            ' another new record.
            txtactcode.Enabled = False
            txtactsub.Enabled = False
            fp_NewActivity()
            ' Buffer state goes back to "0" after a successful save, as HideControls does when the
            ' edit panel closes.
            txtBufferState.Value = "0"

            HideControls("Hide Grid")

        Catch ex As Exception

            ' The insert is committed before the group and employee-control steps, so this message
            ' can follow a row that was saved.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Error! Ocurred while saving data.'); </script>")

        End Try

    End Sub

    '---------------------------------------------------
    ' Saves only the selected record to Activity table
    '---------------------------------------------------
    Private Sub fp_UpdateRecord()
        Dim cmd As OleDbCommand
        Dim lsSql As String

        Try

            Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
            Dim s_ID As String
            ' The key comes from the selected row, or from the query string when nothing is
            ' selected, upper-cased before matching.
            If Request.QueryString("ActivityID") Is Nothing OrElse gridActivity.SelectedIndex >= 0 Then
                s_ID = gridActivity.SelectedItem.Cells(1).Text.Trim.ToUpper
            Else
                s_ID = Request.QueryString("ActivityID").ToUpper
            End If

            If Not ff_GeneralRequiredFieldsExists() Then Exit Sub



            If objCustomUIActivity.ValidateOtherFieldsForTypes(Me.Page) = False Then
                Exit Sub
            End If

            ' Every ? marker is bound by position, so the AddWithValue calls below must follow
            ' this exact order: description, three taxes, minimum hours, cost, bill, overtime
            ' rate, income and expense accounts, Other1 to Other3, default group, memo, then the
            ' ID.
            sb.Append ("UPDATE Activity SET ")
            sb.Append ("ActivityDescription=?,")
            sb.Append ("Tax1_Rate=?,")
            sb.Append ("Tax2_Rate=?,")
            sb.Append ("Tax3_Rate=?,")

            sb.Append ("AC_MinHours=?,")
            'Money fields
            sb.Append ("AC_CostRate=?,")
            sb.Append ("AC_BillRate=?,")
            'Over Time Bill Rate
            sb.Append ("OTBR=?,")
            'Other fields
            sb.Append ("IncomeAccountID=?,")
            sb.Append ("ExpenseAccountID=?,")
            sb.Append ("Other1=?,")
            sb.Append ("Other2=?,")
            sb.Append ("Other3=?,")

            ' Billable and inactive go in as literal -1 or 0, so they add no parameters.
            If chkBillable.Checked Then
                sb.Append("ActivityBillable=-1,")
            Else
                sb.Append("ActivityBillable=0,")
            End If

            If chkinactive.Checked Then
                sb.Append("IsInactive=-1,")
            Else
                sb.Append("IsInactive=0,")
            End If

            'Group ID
            sb.Append ("DefaultGroupID=?,")
            'Memo
            sb.Append ("AC_Memo=?,")

            ' The timestamp is written as a quoted literal from MakeUSDATE, not as a parameter.
            sb.Append ("LastUpdated='" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'")
            sb.Append (" WHERE " & "ActivityID" & "=?;")

            cmd = New OleDbCommand(sb.ToString, Session("cnGlobal"))
            cmd.Parameters.AddWithValue("@ActivityDescription", txtactdesc.Text.Trim)
            ' Numeric fields go through ff_ToUSDecimal; text that does not parse throws and ends
            ' in the Catch below.
            cmd.Parameters.AddWithValue("@Tax1_Rate", ff_ToUSDecimal(txtactrat1.Text.Trim))
            cmd.Parameters.AddWithValue("@Tax2_Rate", ff_ToUSDecimal(txtactrat2.Text.Trim))
            cmd.Parameters.AddWithValue("@Tax3_Rate", ff_ToUSDecimal(txtactrate3.Text.Trim))
            cmd.Parameters.AddWithValue("@AC_MinHours", ff_ToUSDecimal(txtminhrs.Text.Trim))
            cmd.Parameters.AddWithValue("@AC_CostRate", ff_ToUSDecimal(txtactcostrate.Text.Trim))
            cmd.Parameters.AddWithValue("@AC_BillRate", ff_ToUSDecimal(txtactbillrate.Text.Trim))
            cmd.Parameters.AddWithValue("@OTBR", ff_ToUSDecimal(txtactotbillrate.Text.Trim))
            cmd.Parameters.AddWithValue("@IncomeAccountID", DDIncAccntID.SelectedValue)
            cmd.Parameters.AddWithValue("@ExpenseAccountID", DDExpnseAccntID.SelectedValue)
            cmd.Parameters.AddWithValue("@Other1", TxtOther1.Text.Replace("'", ""))
            cmd.Parameters.AddWithValue("@Other2", TxtOther2.Text.Replace("'", ""))
            cmd.Parameters.AddWithValue("@Other3", TxtOther3.Text.Replace("'", ""))
            ' Default group and memo pass through gf_CleanString, while the Other fields only lose
            ' apostrophes.
            cmd.Parameters.AddWithValue("@DefaultGroupID", CStr(gf_CleanString(txtActivityDefaultGroup.Text.Trim)))
            cmd.Parameters.AddWithValue("@AC_Memo", CStr(gf_CleanString(txtactmemo.Text.Trim)))
            cmd.Parameters.AddWithValue("@ActivityID", s_ID)
            ' The affected-row count is not read, so the success message follows however many rows
            ' matched the ID.
            cmd.ExecuteNonQuery()
            'Call BindGrid with selected records to maintain selection 
            BindGrid()

            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data updated successfully','MID'); </script>")

            WriteToEventLogFile(Session("gs_UserID").ToString, "Activity", "Modify", txtactcode.Text)
            txtBufferState.Value = "0"

        Catch ex As Exception
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Error! Ocurred while updating data.'); </script>")
        Finally

        End Try


    End Sub
    Private Function ff_ToUSDecimal(ByVal value As String) As Decimal
        ' Converts with gf_ConvertNumToUSDecimal, writes the result with invariant culture and
        ' parses it back with invariant culture, so 12.5 becomes "12.5" and then 12.5D whatever
        ' the server culture. Parse failures propagate to the caller.
        Dim sValue As String = Convert.ToString(gf_ConvertNumToUSDecimal(value), System.Globalization.CultureInfo.InvariantCulture)
        Return Decimal.Parse(sValue.Trim, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture)
    End Function
    '---------------------------------------------------
    ' Saves Record to Activity table
    '---------------------------------------------------
    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click

        fp_UpdateRecord()
    End Sub

    '---------------------------------------------------
    ' Call function that deletes a record
    '---------------------------------------------------
    Private Sub cmdDelete_Click()
        fp_DelRecord()
    End Sub
    '---------------------------------------------------
    ' deletes the current Item in Activity table
    '---------------------------------------------------
    Private Sub fp_DelRecord()
        Dim s_Result, strCurrActivityID As String
        Dim iResult As Short
        Dim strAutoAddExpOnActivityAssignment As String

        strCurrActivityID = ""

        ' The key is read before the selection check below.
        If Request.QueryString("ActivityID") Is Nothing OrElse gridActivity.SelectedIndex >= 0 Then
            strCurrActivityID = gridActivity.SelectedItem.Cells(1).Text.Trim
        Else
            strCurrActivityID = Request.QueryString("ActivityID")
        End If

        ' A grid selection is required even when the query string supplies the ID.
        If gridActivity.SelectedIndex < 0 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> alert('Select a record to delete.'); </script>")
        Else

            ' check if this is a standard Activity, if so prevent the delete action, warn the user
            If ff_CheckforStandardCodes(strCurrActivityID, "Delete") Then

                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> alert('This is a standard Activity and can not be deleted.'); </script>")

            Else
                Try
                    'delete action
                    iResult = gf_DeleteRecord(strCurrActivityID, "ActivityID", "Activity", Session("gs_DataProvider"), Session("cnGlobal"))
                    'If records is sucessfully deleted from database, then add a record into the ID History table
                    If iResult = 0 Then
                        ' A zero result from gf_DeleteRecord adds an ID history entry with the
                        ' same old and new ID.
                        gp_ChangeIDHistoryAddRecord(1, "Activity", strCurrActivityID, strCurrActivityID, Session("gs_UserID").ToString)
                    End If
                    ' The event log takes the code from the edit panel's text box, not from the
                    ' deleted ID.
                    WriteToEventLogFile(Session("gs_UserID").ToString, "Activity", "Delete", txtactcode.Text)

                    ' fp_Cancel rebinds and opens the first row of the page in the edit panel.
                    fp_Cancel()
                Catch ex As Exception

                End Try

            End If
        End If

    End Sub

    '---------------------------------------------------
    ' Check for Hard coded Activity ID 
    '---------------------------------------------------
    Private Function ff_CheckforStandardCodes(ByVal ID As String, ByVal action As String) As Boolean

        'Hard coded Activity codes 
        HttpContext.Current.Session("gs_DefaultGENVAC") = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "ACTIVITY_VAC", "GEN:VAC", False)
        ' The four standard IDs are reloaded from settings on every call, with "GEN:VAC",
        ' "GEN:SICK", "GEN:HOL" and "GEN:COMP" passed as the third argument.
        HttpContext.Current.Session("gs_DefaultGENSICK") = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "ACTIVITY_SICK", "GEN:SICK", False)
        HttpContext.Current.Session("gs_DefaultGENHOL") = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "ACTIVITY_HOL", "GEN:HOL", False)
        HttpContext.Current.Session("gs_DefaultGENCOMP") = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "ACTIVITY_COMP", "GEN:COMP", False)

        ' Matching ignores case: "gen:sick" matches "GEN:SICK". A match falls through the empty
        ' first Case to the action check; any other ID returns False.
        Select Case ID.ToUpper

            Case CStr(Session("gs_DefaultGENCOMP")).ToUpper, _
                CStr(Session("gs_DefaultGENHOL")).ToUpper, _
                CStr(Session("gs_DefaultGENSICK")).ToUpper, _
                CStr(Session("gs_DefaultGENVAC")).ToUpper

            Case Else
                'Do nothing
                Return False
        End Select

        ' "Delete" blocks a standard code outright. "Update" blocks it when the form's CODE:SUB
        ' differs from the ID or Billable is checked. Any other action returns the default False.
        Select Case action
            Case "Delete"
                Return True 'Not allowed to delete the hard coded activities

            Case "Update"
                If txtactcode.Text.Trim.ToUpper & ":" & txtactsub.Text.Trim.ToUpper <> ID Or chkBillable.Checked Then
                    Return True
                Else
                    Return False
                End If
        End Select

    End Function

    ''' <summary>
    ''' Returns the configured standard IDs as one string with a comma before each value, such as
    ''' ",GEN:VAC,GEN:SICK", in the order the rows come back; Nothing on error.
    ''' </summary>
    Private Function ff_getStandardActivityCodes() As String

        Dim cmd As OleDbCommand = Nothing
        Dim drReader As OleDbDataReader = Nothing
        Dim lsSql As String = String.Empty
        Dim strPredefinedActCodes1 As String = String.Empty
        Try

            lsSql = "Select ParamName,ParamValue from BQSTable where ParamName='ACTIVITY_COMP' or ParamName='ACTIVITY_HOL' or ParamName='ACTIVITY_SICK' or ParamName='ACTIVITY_VAC'"
            cmd = New OleDbCommand(lsSql, Session("cnGlobal"))
            drReader = cmd.ExecuteReader

            While drReader.Read
                strPredefinedActCodes1 = strPredefinedActCodes1 & "," & drReader("ParamValue")
            End While

            Return strPredefinedActCodes1

        Catch ex As Exception
            Return Nothing

        Finally

            cmd.Dispose()
            drReader.Close()

        End Try

    End Function
    '-----------------------------------------------------
    ' Opens Crystal report of Activity Codes
    '-----------------------------------------------------

    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        ' The list and the edit panel both open this same report from their print controls.
        gp_OpenReport("Activity Codes Master File", Session, Me.Page, True)

    End Sub
    Private Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        gp_OpenReport("Activity Codes Master File", Session, Me.Page, True)

    End Sub

    ''' <summary>
    ''' Toggles direction when the same column is clicked again and starts a new column at ASC:
    ''' ActivityCode gives "ActivityCode ASC", again "ActivityCode DESC", then ActivityDescription
    ''' "ActivityDescription ASC". The query keeps the employee-control join but has no IsInActive
    ''' filter or COUNT, unlike BindGrid, and is read at the current page index.
    ''' </summary>
    Private Sub gridActivity_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridActivity.SortCommand
        Dim dt As New DataTable
        Try

            Dim ss_SortClause As String

            'If the sort column is the same, then we just need to change the direction
            'otherwise, start over with ascending values.
            If Session("fs_LastSortField_AC") = e.SortExpression.ToString Then
                If Session("fs_LastSortOrder_AC") = "ASC" Then
                    ss_SortClause = e.SortExpression.ToString & " DESC"
                    Session("fs_LastSortOrder_AC") = "DESC"
                Else
                    ss_SortClause = e.SortExpression.ToString & " ASC"
                    Session("fs_LastSortOrder_AC") = "ASC"
                End If
            Else
                ss_SortClause = e.SortExpression.ToString & " ASC"
                Session("fs_LastSortOrder_AC") = "ASC"
            End If
            'Now that we have the direction and field to sort on
            '- set up the sort string
            Session("SortField_AC") = e.SortExpression.ToString
            ' The search placeholder follows the sort column, which is also the column
            ' cmdFind_Click searches.
            fp_ChangeButtonCaption(Session("SortField_AC"))
            ' Stored with its "ORDER BY" prefix for paging, searching and fp_Cancel, which pass it
            ' to BindGrid.
            Session("fs_OrderBy_AC") = "ORDER BY " & ss_SortClause
            Session("fs_sSQL_AC") = "SELECT * FROM Activity "

            'add security for activity
            If Session("giAC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                Session("fs_sSQL_AC") += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE " &
                            " " & "ControlType" & " = 2 AND EmployeeControl." &
                            "EmployeeID" & " = '" & Session("gs_UserID") & "') EC "
                Session("fs_sSQL_AC") += ("ON " & "Activity" & "." & "ActivityID" & " = EC." & "ControlID" & " ")
            End If

            Session("fs_sSQL_AC") += Session("fs_OrderBy_AC") & ";"

            dt = _
          gf_GetDataTable(Session("cnGlobal"), _
              CStr(Session("fs_sSQL_AC")), CShort(gridActivity.CurrentPageIndex), CShort(ddRows.SelectedValue), _
              Session("MaximumRecords_AC"))

            gridActivity.DataSource = dt
            gridActivity.DataBind()
            ' Recorded after binding so the next click on this column toggles the direction.
            Session("fs_LastSortField_AC") = e.SortExpression.ToString

            gridActivity.SelectedIndex = -1

            ' Saved without "ORDER BY"; fp_GetActivitySettings adds the prefix back on the next
            ' visit.
            gf_WriteSettings(Session("cnGlobal"), "GRIDSORTFIELD_ACTIVITY", ss_SortClause, True, Session("gs_UserID").ToUpper) 'save last order

        Catch
        End Try
    End Sub
    Private Sub fp_ChangeButtonCaption(ByVal setText As String)

        Dim a As String = setText

        ' Unlisted columns fall back to "Search Code ...".
        Select Case a

            Case "IsProduct"
                txtFind.Text = "Search Product ..."
            Case "ActivitySub"
                txtFind.Text = "Search Sub ..."
            Case "ActivityCode"
                txtFind.Text = "Search Code ..."
            Case "ActivityDescription"
                txtFind.Text = "Search Description ..."
            Case "AC_CostRate"
                txtFind.Text = "Search Cost Rate ..."
            Case "AC_BillRate"
                txtFind.Text = "Search Bill Rate ..."
            Case "OTBR"
                txtFind.Text = "Search OT Bill Rate ..."
            Case "ActivityBillable"
                txtFind.Text = "Search Billable ..."
            Case "AC_MinHours"
                txtFind.Text = "Search Min Hrs ..."
            Case "Tax1_Rate"
                txtFind.Text = "Search Tax1_Rate ..."
            Case "Tax2_Rate"
                txtFind.Text = "Search Tax2_Rate ..."
            Case "Tax3_Rate"
                txtFind.Text = "Search Tax3_Rate ..."
            Case "IsInActive"
                txtFind.Text = "Search InActive ..."
            Case "IncomeAccountID"
                txtFind.Text = "Search Income AccID ..."
            Case "ExpenseAccountID"
                txtFind.Text = "Search Expense AccID ..."
            Case Else
                txtFind.Text = "Search Code ..."

        End Select

    End Sub
    ''' <summary>
    ''' Searches the current sort column, ActivityID when none is set, with LIKE '%text%' and
    ''' apostrophes doubled. A COUNT with the same join decides the outcome: zero shows an alert and
    ''' rebinds the normal list, otherwise every match is loaded through ff_findRows. With
    ''' active-only checked the count adds "and IsInActive=0" and the list "and
    ''' IsInActive&lt;&gt;-1".
    ''' </summary>
    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        Dim cmd As OleDbCommand = Nothing


        Try

            Dim dt As New DataTable
            Dim iCountRec As Integer
            Dim lsSQL2 As String
            Dim lsSQLTotcnt As String
            Dim strWhereClause As String = String.Empty
            Dim strSearch As String

            lsSQL2 = String.Empty
            strSearch = String.Empty

            ' Build SQL to search for item in grid 
            If Session("SortField_AC") = "" Then
                Session("SortField_AC") = "ActivityID"
            End If
            ' Yes/No columns: text containing "y" becomes "-1" and text containing "n" becomes
            ' "0", so "yes" gives "-1" and "no" gives "0"; the typed text is kept in strSearch and
            ' put back afterwards.
            If Session("SortField_AC") = "ActivityBillable" Or Session("SortField_AC") = "IsInActive" Then
                If InStr((txtFind.Text.ToLower).Trim, "y") Then
                    strSearch = txtFind.Text
                    txtFind.Text = "-1"
                End If
                If InStr((txtFind.Text.ToLower).Trim, "n") Then
                    strSearch = txtFind.Text
                    txtFind.Text = "0"
                End If
            End If
            ' An empty box rebinds the default list, but the method carries on with no WHERE
            ' clause.
            If txtFind.Text <> "" Then
                strWhereClause = " WHERE (" & Session("SortField_AC") & " Like '%" & txtFind.Text.Replace("'", "''") & "%') "
            Else 'If textbox is empty
                BindGrid()
            End If

            lsSQLTotcnt = "SELECT COUNT(*) FROM Activity "  'to get total count

            If Session("giAC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                lsSQLTotcnt += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE " &
                    " " & "ControlType" & " = 2 AND EmployeeControl." &
                    "EmployeeID" & " = '" & Session("gs_UserID") & "') EC "
                lsSQLTotcnt += " ON " & "Activity" & "." & "ActivityID" & " = EC." & "ControlID" & " "
            End If

            If chk_Status.Checked = True Then


                cmd = New OleDbCommand(lsSQLTotcnt & strWhereClause & " and IsInActive=0", Session("cnGlobal"))
            Else

                cmd = New OleDbCommand(lsSQLTotcnt & strWhereClause, Session("cnGlobal"))

            End If
            ' ExecuteScalar runs twice, once for the null test and once for the count.
            If Not IsDBNull(cmd.ExecuteScalar()) Then
                iCountRec = cmd.ExecuteScalar()

                If iCountRec = 0 Then
                    cmd.Dispose()
                    Me.gridActivity.VirtualItemCount = iCountRec
                    If strSearch <> "" Then
                        txtFind.Text = strSearch
                    End If
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion,\n leave the search box blank and click on Find.'); </script>")
                    Me.gridActivity.CurrentPageIndex = 0
                    lsSQLTotcnt &= ";"

                    dt = gf_GetDataTable(Session("cnGlobal"), lsSQLTotcnt, 0, CShort(ddRows.SelectedValue), Session("MaximumRecords"))
                    ' After a search with no matches the list returns to page 0 in the stored
                    ' order and the search box is emptied.
                    BindGrid(CStr(Session("fs_OrderBy_AC")))
                    gridActivity.SelectedIndex = -1
                    txtFind.Text = ""
                    Exit Sub
                Else
                    Me.gridActivity.VirtualItemCount = iCountRec
                    lsSQL2 = "SELECT * FROM Activity "

                    If Session("giAC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        lsSQL2 += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE " &
                            " " & "ControlType" & " = 2 AND EmployeeControl." &
                            "EmployeeID" & " = '" & Session("gs_UserID") & "') EC "
                        lsSQL2 += " ON " & "Activity" & "." & "ActivityID" & " = EC." & "ControlID" & " "
                    End If

                    If chk_Status.Checked = True Then
                        lsSQL2 += strWhereClause & " and IsInActive<>-1 " & Session("fs_OrderBy_AC") & ";"
                    Else
                        lsSQL2 += strWhereClause & Session("fs_OrderBy_AC") & ";"

                    End If
                    Me.gridActivity.CurrentPageIndex = 0
                    ' Unlike BindGrid, the matches are read into one table by ff_findRows rather
                    ' than fetched a page at a time.
                    dt = ff_findRows(Session("cnGlobal"), lsSQL2)
                    Me.gridActivity.DataSource = dt
                    Me.gridActivity.DataBind()
                    ' Searching the inactive column turns the active-only filter off so later
                    ' rebinds keep inactive matches in the list.
                    If Session("SortField_AC") = "IsInActive" Then
                        Session("ActivityStatus") = -1
                        chk_Status.Checked = False

                    End If
                    If strSearch <> "" Then
                        txtFind.Text = strSearch
                    End If
                End If
            Else
                If strSearch <> "" Then
                    txtFind.Text = strSearch
                End If
                ' A null count is treated as no data: VirtualItemCount becomes 1 and the alert is
                ' shown.
                iCountRec = 1
                Me.gridActivity.VirtualItemCount = iCountRec
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> alert('Your search did not return any data.Please enter correct search value. \n To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
                Exit Sub
            End If

        Catch
            Exit Sub
        Finally
            cmd.Dispose()
            cmd = Nothing

        End Try

    End Sub
    ''' <summary>
    ''' Fill opens the connection if it is closed and returns it to that state afterwards; the ByRef
    ''' connection is never reassigned.
    ''' </summary>
    Public Function ff_findRows(ByRef pcnGlobal As OleDbConnection, ByVal SQL As String) As DataTable

        Dim dt As New DataTable
        Dim da As OleDbDataAdapter

        da = New OleDbDataAdapter(SQL, pcnGlobal)
        da.Fill(dt)
        Return dt
    End Function

    '---------------------------------------------------
    ' Clears fields so user can enter a new record
    '---------------------------------------------------
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click

        ' New mode makes HideControls hide the attach and next/previous controls.
        Me.ViewState("Ac_mode") = "New"
        fp_NewActivity()
        HideControls("Hide Grid")

    End Sub

    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        cmdNew_Click(Nothing, Nothing)
    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_saveRecord()
    End Sub

    Private Sub lnkUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        fp_UpdateRecord()

    End Sub

    ''' <summary>
    ''' Parameterless; the lnkCancel click is handled by the two-argument lnkCancel_Click further
    ''' down.
    ''' </summary>
    Private Sub lnkCancel_Click()
        ' Reinitialize all filters etc. as at form load.

        BindGrid()
        fp_NewActivity()
        cmdNew.Enabled = CBool(Session("giAC_AllowAddNew"))
        lnkNew.Enabled = CBool(Session("giAC_AllowAddNew"))
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False

    End Sub

    ''' <summary>
    ''' Used after a delete: when the page held a single row, such as one row on page 3, it goes
    ''' back to page 0 because that page is now empty. The list is then rebound with the stored
    ''' order and its first row opened in the edit panel.
    ''' </summary>
    Private Sub fp_Cancel()
        Try
            If gridActivity.Items.Count = 1 Then
                gridActivity.CurrentPageIndex = 0
            End If

            BindGrid(CStr(Session("fs_OrderBy_AC")), gridActivity.CurrentPageIndex)
            gridActivity.SelectedIndex = 0
            SetGridEditMode()
        Catch
        End Try
    End Sub


    Private Sub lnkDelete_Click()

        fp_DelRecord()
    End Sub

    ''' <summary>
    ''' Checked lists active records only (status 0) and stores "1"; unchecked lists all records
    ''' (status -1) and stores "0". fp_GetActivitySettings turns the stored string back into the
    ''' checkbox state.
    ''' </summary>
    Protected Sub chk_Status_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Status.CheckedChanged
        If chk_Status.Checked = True Then
            Session("ActivityStatus") = 0
            gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_ACTIVITY", "1", True, UCase(Session("gs_UserID")))
        Else
            Session("ActivityStatus") = -1
            gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_ACTIVITY", "0", True, UCase(Session("gs_UserID")))
        End If
        ' Rebinds page 0 in the default ActivityID order, not the stored sort.
        BindGrid()
        gridActivity.SelectedIndex = -1

    End Sub
    '---------------------------------------------------
    ' Inserts an Employee Control Record
    '---------------------------------------------------
    Public Sub fp_UpdateEmployeeControlTable(ByVal pID As String, ByVal pTable As String, Optional ByVal pType As String = "", Optional ByVal DoAll As Boolean = False)

        ' Links a record to the current user in EmployeeControl with ControlType 2, the value the
        ' grid join filters on, so the restricted list includes it. Only the "Activity" table is
        ' handled, a "DELETE" type does nothing, and an existing link is not added twice. Errors
        ' are swallowed.
        Dim lsSql As String
        Dim lsResult As String

        ' function is called after updating records. And the below code ensures the current user can see records added by herself
        If CStr(pID.Trim) = "" And DoAll = False Then Exit Sub
        If pTable.Trim = "" Then Exit Sub

        Try

            Select Case pType

                Case "DELETE"
                    Exit Sub

                Case Else

                    Select Case pTable

                        Case "Activity"

                            'New records at Activity add it to Employee Control Table.
                            lsSql = "SELECT COUNT(*) FROM EmployeeControl WHERE EmployeeID = '" &
                                        Session("gs_UserID") & "' AND ControlType =2 AND ControlID='" &
                                        pID.Replace("'", "''") & "';"

                            lsResult = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))

                            ' A blank scalar result is treated as no existing link.
                            If lsResult = "0" Or lsResult = "" Then

                                lsSql = "INSERT INTO EmployeeControl(EmployeeControlID, EmployeeID, ControlType, ControlID, LastUpdated)"

                                ' SQL provider: the GUID as a quoted "{...}" string and
                                ' DateTime.UtcNow in its default string form; otherwise an OLE DB
                                ' {guid {...}} literal and a #...# date from MakeUSDATE.
                                If UCase(Session("gs_DataProvider")) = "SQL" Then
                                    lsSql += " VALUES ('{" & Guid.NewGuid.ToString & "}','" & Session("gs_UserID") & "',2,'" & pID.Replace("'", "''") & "','" &
                                                            DateTime.UtcNow & "');"
                                Else
                                    lsSql += " VALUES ({guid {" & Guid.NewGuid.ToString & "}},'" & Session("gs_UserID") & "',2,'" & pID.Replace("'", "''") & "',#" &
                                                            MakeUSDATE(DateTime.UtcNow) & "#);"
                                End If

                                gf_ExecuteQuery(Session("cnGlobal"), lsSql)

                            End If


                    End Select

            End Select

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Checks each non-empty Other box against its type in the parallel othertype array: NUMERIC by
    ''' IsNumeric, DATE by IsDate, CURRENCY by parsing with NumberStyles.Currency and reformatting.
    ''' The first failure alerts, clears and focuses that box and returns False; other types pass.
    ''' Exceptions are rethrown.
    ''' </summary>
    Private Function fp_ValidateActivityOtherFields(ByVal txtOther() As TextBox, ByVal othertype() As String) As Boolean

        Dim iCount As Short
        Try

            For iCount = 0 To txtOther.Length() - 1

                If txtOther(iCount).Text <> "" Then
                    Select Case othertype(iCount).ToUpper()
                        Case "NUMERIC"

                            If IsNumeric(txtOther(iCount).Text.Trim) = False Then
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> alert('Please enter a valid Numeric Value.'); </script>")
                                txtOther(iCount).Text = ""
                                txtOther(iCount).Focus()
                                Return False
                            End If

                        Case "DATE"

                            If IsDate(txtOther(iCount).Text.Trim) = False Then
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> alert('Please enter a valid Date.'); </script>")
                                txtOther(iCount).Text = ""
                                txtOther(iCount).Focus()
                                Return False
                            End If

                        Case "CURRENCY"

                            Try
                                ' In a culture using "$" and ",", "$1,234.50" parses to 1234.5 and
                                ' is written back as currency text.
                                txtOther(iCount).Text = Convert.ToString(Double.Parse(txtOther(iCount).Text.Trim, System.Globalization.NumberStyles.Currency))
                                txtOther(iCount).Text = Format(txtOther(iCount).Text.Trim, "Currency")
                            Catch ex As Exception
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> alert('Please enter a valid Currency Value. '); </script>")
                                txtOther(iCount).Text = ""
                                txtOther(iCount).Focus()
                                Return False
                            End Try

                    End Select
                End If
            Next
            Return True

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Mode names are compared trimmed and upper-cased, so case does not matter, and an unknown
    ''' mode changes nothing. Visibility is set through CSS display, which Page_PreRender reads on
    ''' the grid to decide whether to render the custom fields.
    ''' </summary>
    Public Sub HideControls(Optional ByVal pMode As String = "Hide Grid")
        Dim a As String = pMode.Trim.ToUpper

        Select Case a

            Case "Hide Edit Panel".Trim.ToUpper
                pnlEditPanel.Style.Add("display", "none")
                pnlEditPanel.Style.Add("top", "55px")
                pnlTB.Style.Add("display", "none")
                pnlactionstrip.Style.Add("display", "block")
                gridActivity.Style.Add("display", "block")
                ' Buffer state returns to "0" whenever the edit panel closes.
                txtBufferState.Value = "0"

            Case "Hide Grid".Trim.ToUpper
                pnlEditPanel.Style.Add("display", "block")
                pnlEditPanel.Style.Add("top", "55px")
                pnlTB.Style.Add("display", "block")
                ' Attach and next/previous controls appear only when Ac_mode is "Edit"; New mode
                ' hides them.
                If Me.ViewState("Ac_mode") = "Edit" Then
                    cmdLinkFile.Visible = True
                    lnkAttachFiles.Visible = True
                    cmdNext.Visible = True
                    lnkNext.Visible = True
                    cmdPrevious.Visible = True
                    lnkPrevious.Visible = True
                Else
                    cmdLinkFile.Visible = False
                    lnkAttachFiles.Visible = False
                    cmdNext.Visible = False
                    lnkNext.Visible = False
                    cmdPrevious.Visible = False
                    lnkPrevious.Visible = False

                End If
                ' The action strip and grid are hidden while the edit panel is shown.
                pnlactionstrip.Style.Add("display", "none")
                gridActivity.Style.Add("display", "none")


        End Select

    End Sub
    ''' <summary>
    ''' Saves the search text, then opens a blank record the same way cmdNew_Click does.
    ''' </summary>
    Protected Sub cmdAddNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdAddNew.Click
        fp_SaveDisplaySettings()
        Me.ViewState("Ac_mode") = "New"
        fp_NewActivity()
        HideControls("Hide Grid")

    End Sub

    ''' <summary>
    ''' Shares its name with the image-button handler; the different signature lets this overload
    ''' serve the link.
    ''' </summary>
    Protected Sub cmdAddNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAddNew.Click
        cmdAddNew_Click(Nothing, Nothing)
    End Sub
    Protected Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
        'Set Visible property
        Me.cmdSave.Visible = Me.cmdSave.Enabled
        Me.lnkSave.Visible = Me.cmdSave.Enabled

        Me.cmdUpdate.Visible = Me.cmdUpdate.Enabled
        Me.lnkUpdate.Visible = Me.cmdUpdate.Enabled

        ' When neither is enabled, Save is still shown, in its disabled state.
        If Not (Me.cmdSave.Enabled) And Not (Me.cmdUpdate.Enabled) Then
            Me.cmdSave.Visible = True
            Me.lnkSave.Visible = True
        End If

        ' Custom fields are built only when the grid is hidden, that is while the edit panel is
        ' displayed.
        If gridActivity.Style("Display") = "none" Then
            objCustomUIActivity.CreateCustomList()
            objCustomUIActivity.RenderCustomFields("")
        End If
        ' Cleared on every render, so the batch change only sends rows picked on the current page.
        hidSelectedRow.Value = ""
    End Sub
    Protected Sub cmdPrintEditPanel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrintEditPanel.Click
        gp_OpenReport("Activity Codes Master File", Session, Me.Page, True)
    End Sub

    Protected Sub lnkPrintEditPanel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintEditPanel.Click
        gp_OpenReport("Activity Codes Master File", Session, Me.Page, True)
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click
        ' Returns to the grid without rebinding; if the record is inactive while the grid lists
        ' only active records, the selection is dropped. New is re-enabled by permission.
        If chkinactive.Checked AndAlso chk_Status.Checked Then
            gridActivity.SelectedIndex = -1
        End If
        cmdNew.Enabled = CBool(Session("giAC_AllowAddNew"))
        lnkNew.Enabled = CBool(Session("giAC_AllowAddNew"))
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False
        Me.HideControls("Hide Edit Panel")
    End Sub
    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        cmdCancel_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Opens FileAttach.aspx for the selected record with Type=19, the same type
    ''' fp_GetCount_Attachments counts. A selection is required, and the window opens only when the
    ''' resolved ID is non-empty.
    ''' </summary>
    Private Sub fp_AttachFiles()
        Dim strFile As String
        If gridActivity.SelectedIndex = -1 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Please select an entry prior to linking file.'); </script>")
        Else
            ' IIf evaluates both arguments; SelectedItem exists here because SelectedIndex is not
            ' -1 in this branch.
            strFile = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & IIf(Request.QueryString("ActivityID") Is Nothing OrElse gridActivity.SelectedIndex >= 0, gridActivity.SelectedItem.Cells(1).Text.Trim, Request.QueryString("ActivityID"))
            strFile += "&Type=" & CStr(19) & "'"
            If CStr(IIf(Request.QueryString("ActivityID") Is Nothing OrElse gridActivity.SelectedIndex >= 0, gridActivity.SelectedItem.Cells(1).Text.Trim, Request.QueryString("ActivityID"))) <> "" Then ' this is just to make sure the proper PK value is passed before launching screen.
                Me.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "MyWin", strFile & ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
            End If
        End If

    End Sub
    Protected Sub cmdLinkFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdLinkFile.Click
        fp_AttachFiles()
    End Sub

    Protected Sub lnkAttachFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
        fp_AttachFiles()
    End Sub

    Protected Sub cmdPnlOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPnlOk.Click
        'Me.ViewState("TEActivityCount") prevents the deletion when Time Entry records exist
        ' otherwise delete
        If CInt(Me.ViewState("TEActivityCount")) <= 0 Then 'No time entries use it so delete it             
            fp_DelRecord()
        End If
        PanelAlert.Visible = False
        pnlactionstrip.Enabled = True
        gridActivity.Enabled = True
        ' Selection is cleared only after fp_DelRecord, which needs it to find the record.
        gridActivity.SelectedIndex = -1

    End Sub

    ''' <summary>
    ''' Restores the page without deleting and leaves the selection as it was.
    ''' </summary>
    Protected Sub cmdPnlCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPnlCancel.Click
        PanelAlert.Visible = False
        pnlactionstrip.Enabled = True
        gridActivity.Enabled = True

    End Sub

    Protected Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        ' The page index returns to 0 because the old index may exceed the page count at the new
        ' size. The saved setting is the dropdown index, and the rebind uses the default
        ' ActivityID order.
        Me.gridActivity.CurrentPageIndex = 0
        Me.gridActivity.PageSize = CInt(Me.ddRows.SelectedValue)
        'Code to save the number of rows the client wants to see,even when the user exits the form .
        gf_WriteSettings(Session("cnGlobal"), "NUMBER_OF_ROWS_ACTIVITY", ddRows.SelectedIndex, True, UCase(Session("gs_UserID")))

        BindGrid()
        gridActivity.SelectedIndex = -1
    End Sub

    Protected Sub lnkNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNext.Click
        fp_MoveNext()
    End Sub
    Protected Sub cmdNext_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNext.Click
        fp_MoveNext()
    End Sub
    Protected Sub lnkPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrevious.Click
        fp_MovePrevious()
    End Sub
    Protected Sub cmdPrevious_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrevious.Click
        fp_MovePrevious()
    End Sub
    ''' <summary>
    ''' Moves within the rows of the current page only; on the last row Next is disabled instead.
    ''' Example: with ten rows and row 9 selected, Next is disabled. SetGridEditMode reloads the
    ''' record again after fp_UpdateSessionVars and fp_fillControls.
    ''' </summary>
    Private Sub fp_MoveNext()
        'move to the next row
        Dim irowCount As Integer
        cmdPrevious.Enabled = True
        lnkPrevious.Enabled = True
        irowCount = gridActivity.Items.Count
        If irowCount > 0 And gridActivity.SelectedIndex < irowCount - 1 Then
            gridActivity.SelectedIndex = gridActivity.SelectedIndex + 1

            'fill the controls 
            fp_UpdateSessionVars()
            fp_fillControls()
            SetGridEditMode()

        Else
            cmdNext.Enabled = False
            lnkNext.Enabled = False


        End If

    End Sub
    ''' <summary>
    ''' Mirror of fp_MoveNext: it stops at row 0 and disables Previous there, after re-enabling
    ''' Next.
    ''' </summary>
    Private Sub fp_MovePrevious()
        Dim irowCount As Integer
        ' move to the previous row
        cmdNext.Enabled = True
        lnkNext.Enabled = True

        irowCount = gridActivity.Items.Count

        If irowCount > 0 And gridActivity.SelectedIndex > 0 Then
            gridActivity.SelectedIndex = gridActivity.SelectedIndex - 1
            'fill the controls 
            fp_UpdateSessionVars()
            fp_fillControls()
            SetGridEditMode()
        Else
            cmdPrevious.Enabled = False
            lnkPrevious.Enabled = False


        End If
    End Sub

#End Region

End Class
