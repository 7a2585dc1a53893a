Partial Public Class ProjectCenter_frmProjectCenterListView
    Inherits System.Web.UI.Page

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''pnlBottom control.
    '''</summary>
    Protected WithEvents pnlBottom As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''txtFind control.
    '''</summary>
    Protected WithEvents txtFind As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cmdFind control.
    '''</summary>
    Protected WithEvents cmdFind As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''txtSelectEmp control.
    '''</summary>
    Protected WithEvents txtSelectEmp As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnRefresh control.
    '''</summary>
    Protected WithEvents btnRefresh As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkRefresh control.
    '''</summary>
    Protected WithEvents lnkRefresh As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdHelp control.
    '''</summary>
    Protected WithEvents cmdHelp As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkHelp control.
    '''</summary>
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdPrint control.
    '''</summary>
    Protected WithEvents cmdPrint As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkPrint control.
    '''</summary>
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdNew control.
    '''</summary>
    Protected WithEvents cmdNew As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkNew control.
    '''</summary>
    Protected WithEvents lnkNew As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdClose control.
    '''</summary>
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkClose control.
    '''</summary>
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''imgbtn_filtermanagers control.
    '''</summary>
    Protected WithEvents imgbtn_filtermanagers As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''Label3 control.
    '''</summary>
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddRows control.
    '''</summary>
    Protected WithEvents ddRows As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''PanEmp control.
    '''</summary>
    Protected WithEvents PanEmp As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''gridEmployee control.
    '''</summary>
    Protected WithEvents gridEmployee As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''gridProject control.
    '''</summary>
    Protected WithEvents gridProject As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''Table2 control.
    '''</summary>
    Protected WithEvents Table2 As Global.System.Web.UI.WebControls.Table

    '''<summary>
    '''lbl_earnedvalue control.
    '''</summary>
    Protected WithEvents lbl_earnedvalue As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''cht_EVGridProjects control.
    '''</summary>
    Protected WithEvents cht_EVGridProjects As Global.System.Web.UI.DataVisualization.Charting.Chart

    '''<summary>
    '''lblmsgCount control.
    '''</summary>
    Protected WithEvents lblmsgCount As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''view_message control.
    '''</summary>
    Protected WithEvents view_message As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''gridMessage control.
    '''</summary>
    Protected WithEvents gridMessage As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''lblReminderContent control.
    '''</summary>
    Protected WithEvents lblReminderContent As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbldolistCount control.
    '''</summary>
    Protected WithEvents lbldolistCount As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''gridToDoLists control.
    '''</summary>
    Protected WithEvents gridToDoLists As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''CountHiddenField control.
    '''</summary>
    Protected WithEvents CountHiddenField As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Hidden3 control.
    '''</summary>
    Protected WithEvents Hidden3 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hidSelectedRow control.
    '''</summary>
    Protected WithEvents hidSelectedRow As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnAllocateGrid control.
    '''</summary>
    Protected WithEvents hdnAllocateGrid As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''postback control.
    '''</summary>
    Protected WithEvents postback As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnMore control.
    '''</summary>
    Protected WithEvents hdnMore As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdn_messages control.
    '''</summary>
    Protected WithEvents hdn_messages As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdn_reminders control.
    '''</summary>
    Protected WithEvents hdn_reminders As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdn_todolist control.
    '''</summary>
    Protected WithEvents hdn_todolist As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnoptions control.
    '''</summary>
    Protected WithEvents hdnoptions As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnScrollPos control.
    '''</summary>
    Protected WithEvents hdnScrollPos As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''test control.
    '''</summary>
    Protected WithEvents test As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''chkShowActive control.
    '''</summary>
    Protected WithEvents chkShowActive As Global.System.Web.UI.WebControls.CheckBox

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

#Region "Variable declarations"

    ''' <summary>
    ''' ASP.NET creates a new page instance for every request, so these fields start fresh on each
    ''' postback. A value that must survive a round trip has to go into view state, session or a
    ''' hidden field instead.
    ''' </summary>
    Dim dt As New DataTable
    ''' <summary>
    ''' An unassigned Integer field is 0, so code reading this before it is set sees zero records.
    ''' </summary>
    Dim fs_MaxRecords As Integer
    Dim f_dtProject As New DataTable
    ''' <summary>
    ''' Holds Nothing until assigned, so any use before then throws a NullReferenceException.
    ''' </summary>
    Dim dAdapterDest As System.Data.OleDb.OleDbDataAdapter
    ''' <summary>
    ''' Starts as String.Empty rather than Nothing, so Length or other instance members can be
    ''' called before anything is assigned.
    ''' </summary>
    Dim ls_HierarcyData As String = String.Empty
    ''' <summary>
    ''' ArrayList stores items as Object, so each item read back must be cast to its real type.
    ''' </summary>
    Dim FSChildNodes As New ArrayList
    Dim fdt_ProjectFlags As New DataTable
    ''' <summary>
    ''' An unassigned Boolean field is False on every request.
    ''' </summary>
    Dim ls_Checked As Boolean
    Dim dsetEmpMgr As New DataSet
    ''' <summary>
    ''' Unlike ls_HierarcyData, this starts as Nothing. Check it before calling string members on it
    ''' or appending it to SQL.
    ''' </summary>
    Dim fs_GridWhereClause As String

#End Region

    ''' <summary>
    ''' The runtime creates the page itself, so the class needs a parameterless constructor. Adding
    ''' a constructor with parameters must not remove this one.
    ''' </summary>
    Public Sub New()
    End Sub

#Region "Page Events"

    ''' <summary>
    ''' Init runs before view state is restored and before Page_Load, so anything wired here exists
    ''' before posted values are applied. InitializeComponent has an empty body, so this call
    ''' currently sets nothing up.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

End Class
