Imports CrystalDecisions.Shared
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports System.Drawing.Color

Partial Public Class ProjectJournal
    Inherits System.Web.UI.Page

    '''<summary>
    '''Head1 control.
    '''</summary>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''title1 control.
    '''</summary>
    Protected WithEvents title1 As Global.System.Web.UI.HtmlControls.HtmlTitle

    '''<summary>
    '''Form1 control.
    '''</summary>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''HiddenMultiProjectCountField control.
    '''</summary>
    Protected WithEvents HiddenMultiProjectCountField As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''pnlProjJournal1 control.
    '''</summary>
    Protected WithEvents pnlProjJournal1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlBottom control.
    '''</summary>
    Protected WithEvents pnlBottom As Global.System.Web.UI.WebControls.Panel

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
    '''cmdDelete control.
    '''</summary>
    Protected WithEvents cmdDelete As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkDelete control.
    '''</summary>
    Protected WithEvents lnkDelete As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdLinkFile control.
    '''</summary>
    Protected WithEvents cmdLinkFile As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkLinkFile control.
    '''</summary>
    Protected WithEvents lnkLinkFile As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdSave control.
    '''</summary>
    Protected WithEvents cmdSave As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkSave control.
    '''</summary>
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdAddJournalCategory control.
    '''</summary>
    Protected WithEvents cmdAddJournalCategory As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkAddJournalCategory control.
    '''</summary>
    Protected WithEvents lnkAddJournalCategory As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdNew control.
    '''</summary>
    Protected WithEvents cmdNew As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkNew control.
    '''</summary>
    Protected WithEvents lnkNew As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdRefresh control.
    '''</summary>
    Protected WithEvents cmdRefresh As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkRefresh control.
    '''</summary>
    Protected WithEvents lnkRefresh As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdClose control.
    '''</summary>
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkClose control.
    '''</summary>
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''Label2 control.
    '''</summary>
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddRows control.
    '''</summary>
    Protected WithEvents ddRows As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''PnlProjCtlFilters control.
    '''</summary>
    Protected WithEvents PnlProjCtlFilters As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblViewBy control.
    '''</summary>
    Protected WithEvents lblViewBy As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddViewBy control.
    '''</summary>
    Protected WithEvents ddViewBy As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblProjectID control.
    '''</summary>
    Protected WithEvents lblProjectID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtProjectID control.
    '''</summary>
    Protected WithEvents txtProjectID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lstProjID control.
    '''</summary>
    Protected WithEvents lstProjID As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''chkShowChildProjectNotes control.
    '''</summary>
    Protected WithEvents chkShowChildProjectNotes As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblPeriod control.
    '''</summary>
    Protected WithEvents lblPeriod As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddPeriod control.
    '''</summary>
    Protected WithEvents ddPeriod As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''chkActiveJournals control.
    '''</summary>
    Protected WithEvents chkActiveJournals As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''pnlFromTo control.
    '''</summary>
    Protected WithEvents pnlFromTo As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblFrom control.
    '''</summary>
    Protected WithEvents lblFrom As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddFromMonth control.
    '''</summary>
    Protected WithEvents ddFromMonth As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddFromDay control.
    '''</summary>
    Protected WithEvents ddFromDay As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddFromYear control.
    '''</summary>
    Protected WithEvents ddFromYear As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblTo control.
    '''</summary>
    Protected WithEvents lblTo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddToMonth control.
    '''</summary>
    Protected WithEvents ddToMonth As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddToDay control.
    '''</summary>
    Protected WithEvents ddToDay As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddToYear control.
    '''</summary>
    Protected WithEvents ddToYear As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''PanList control.
    '''</summary>
    Protected WithEvents PanList As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Image1 control.
    '''</summary>
    Protected WithEvents Image1 As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''txtMultiProjectIDS control.
    '''</summary>
    Protected WithEvents txtMultiProjectIDS As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PanListProject control.
    '''</summary>
    Protected WithEvents PanListProject As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''gridProjectList control.
    '''</summary>
    Protected WithEvents gridProjectList As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''lstReporttypes control.
    '''</summary>
    Protected WithEvents lstReporttypes As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''Panel3 control.
    '''</summary>
    Protected WithEvents Panel3 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''txtJournalNotes control.
    '''</summary>
    Protected WithEvents txtJournalNotes As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblJournalNotes control.
    '''</summary>
    Protected WithEvents lblJournalNotes As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''chkEditJournalActive control.
    '''</summary>
    Protected WithEvents chkEditJournalActive As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''grdProjectJournal control.
    '''</summary>
    Protected WithEvents grdProjectJournal As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''pnlNewProjJoornal control.
    '''</summary>
    Protected WithEvents pnlNewProjJoornal As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Panel1 control.
    '''</summary>
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''cmdNewJournalHelp control.
    '''</summary>
    Protected WithEvents cmdNewJournalHelp As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkNewJournalHelp control.
    '''</summary>
    Protected WithEvents lnkNewJournalHelp As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdNewLinkFile control.
    '''</summary>
    Protected WithEvents cmdNewLinkFile As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkNewLinkFile control.
    '''</summary>
    Protected WithEvents lnkNewLinkFile As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdNewJournalSave control.
    '''</summary>
    Protected WithEvents cmdNewJournalSave As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkNewJournalSave control.
    '''</summary>
    Protected WithEvents lnkNewJournalSave As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdNewJournalClose control.
    '''</summary>
    Protected WithEvents cmdNewJournalClose As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkNewJournalClose control.
    '''</summary>
    Protected WithEvents lnkNewJournalClose As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''panel2 control.
    '''</summary>
    Protected WithEvents panel2 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblDate control.
    '''</summary>
    Protected WithEvents lblDate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''cmbDay control.
    '''</summary>
    Protected WithEvents cmbDay As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cmbMonth control.
    '''</summary>
    Protected WithEvents cmbMonth As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cmbYear control.
    '''</summary>
    Protected WithEvents cmbYear As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblType control.
    '''</summary>
    Protected WithEvents lblType As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblProjID control.
    '''</summary>
    Protected WithEvents lblProjID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtProjID control.
    '''</summary>
    Protected WithEvents txtProjID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblEmployee control.
    '''</summary>
    Protected WithEvents lblEmployee As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtEmployee control.
    '''</summary>
    Protected WithEvents txtEmployee As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Panel4 control.
    '''</summary>
    Protected WithEvents Panel4 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''txtNewJournalNote control.
    '''</summary>
    Protected WithEvents txtNewJournalNote As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblJournalNote control.
    '''</summary>
    Protected WithEvents lblJournalNote As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''chkNewJournalActive control.
    '''</summary>
    Protected WithEvents chkNewJournalActive As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''ddJournalType control.
    '''</summary>
    Protected WithEvents ddJournalType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lstNewProjID control.
    '''</summary>
    Protected WithEvents lstNewProjID As Global.System.Web.UI.WebControls.Image

    Private designerPlaceholderDeclaration As System.Object

#Region "Declarations"
    
    ''' <summary>
    ''' A new page instance is built for every request, so this table starts empty on each postback.
    ''' Rows loaded in an earlier request are not still here.
    ''' </summary>
    Dim dt As New DataTable 'holds the data from the sql
    ''' <summary>
    ''' This is an instance field, so it is 0 at the start of every request until code sets it.
    ''' Anything that sizes the table from it must assign it first in the same request.
    ''' </summary>
    Dim fs_MaxRecords As Integer 'holds the maximum number of records needed, use to build dt
    ''' <summary>
    ''' This starts as an empty string rather than Nothing, so string calls on it before a sort is
    ''' chosen do not fail. Like the other instance fields, its value is lost between postbacks
    ''' unless it is stored somewhere else.
    ''' </summary>
    Private sortField As String = String.Empty 'what field we are sorting by
    
    ''' <summary>
    ''' True when the next sort of the grid is descending; each sort turns it over. Kept in the page's
    ''' view state, as each user's page has its own; False (ascending) until the first sort.
    ''' </summary>
    Private Property bToggle As Boolean
        Get
            Return ViewState("bToggle") IsNot Nothing AndAlso CBool(ViewState("bToggle"))
        End Get
        Set(ByVal value As Boolean)
            ViewState("bToggle") = value
        End Set
    End Property
    ''' <summary>
    ''' True while the page is on a new note (New), False while on a listed one. Kept in the page's
    ''' view state, as each user's page has its own; False until New is pressed.
    ''' </summary>
    Private Property fb_isNew As Boolean
        Get
            Return ViewState("fb_isNew") IsNot Nothing AndAlso CBool(ViewState("fb_isNew"))
        End Get
        Set(ByVal value As Boolean)
            ViewState("fb_isNew") = value
        End Set
    End Property
    ''' <summary>
    ''' Instance strings default to Nothing, not an empty string. Code that reads this before
    ''' assigning it in the same request gets Nothing, and string methods called on it will throw.
    ''' </summary>
    Dim ls_tempdatefrom As String
    ''' <summary>
    ''' This is Nothing until assigned, as with ls_tempdatefrom. It does not keep a value from a
    ''' previous request.
    ''' </summary>
    Dim ls_tempdateto As String
#End Region

    ''' <summary>
    ''' ASP.NET builds the page from a class that inherits this one, and that class calls this
    ''' constructor. It must stay public and take no parameters.
    ''' </summary>
    Public Sub New()
    End Sub
    
End Class
