' Declares the server controls of a web page class derived from Page: a toolbar of paired image
' and link buttons, a selection panel with view, period and date pickers, filter and paging
' buttons, a DataGrid and an edit panel with its own date pickers. Every field is declared
' WithEvents, so handler methods with Handles clauses can subscribe to these controls' click and
' change events.
Imports Common
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Script.Serialization
Imports System.Web.UI.WebControls

Partial Public Class EL1
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' ASP.NET fills each of these fields from the markup control whose ID matches the field name,
    ''' and a field with no matching control stays Nothing.
    ''' </summary>
    Protected WithEvents cmdWorkFlow As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkWorkFlow As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Each toolbar action comes as an ImageButton plus a LinkButton, so a handler meant to react
    ''' to both must list both controls in its Handles clause.
    ''' </summary>
    Protected WithEvents cmdAttachFiles As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAttachFiles As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrint As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSubmit As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSubmit As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdFind As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkFind As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSave As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNew As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNew As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdDelete As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkDelete As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdReturn As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkReturn As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Groups the view-mode drop-down, the text box with its label and link, and the image beside
    ''' the box into one panel, so hiding the panel hides all of them.
    ''' </summary>
    Protected WithEvents pnlSelection As System.Web.UI.WebControls.Panel
    Protected WithEvents LnkEmpProjFilters As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblViewBy As System.Web.UI.WebControls.Label
    Protected WithEvents lblEmpProj As System.Web.UI.WebControls.Label
    Protected WithEvents cmbViewBy As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtEmpProj As System.Web.UI.WebControls.TextBox
    Protected WithEvents lstcmbEmp1 As System.Web.UI.WebControls.Image
    ''' <summary>
    ''' Unlike its neighbours this is an HtmlGenericControl, so it is styled through its Attributes
    ''' and Style collections, not WebControl properties.
    ''' </summary>
    Protected WithEvents pnlinnerSelection As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblPeriod As System.Web.UI.WebControls.Label
    Protected WithEvents lblPeriodIncl As System.Web.UI.WebControls.Label
    Protected WithEvents lnkPreviousDay As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNextDay As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkToday As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmbPeriod As System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' The date is held in three separate lists for month, day and year, so any code that reads or
    ''' sets it has to handle all three together.
    ''' </summary>
    Protected WithEvents ddMonth As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddDay As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddYear As System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmdRefresh As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkRefresh As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents ddApplyFilters As System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Paging is paired the same way as the toolbar, with an image button and a link button for
    ''' each direction.
    ''' </summary>
    Protected WithEvents cmdPrevious As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrevious As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNext As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNext As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Being WithEvents, the grid's item and command events can be caught by Handles clauses.
    ''' </summary>
    Protected WithEvents gridEL As System.Web.UI.WebControls.DataGrid
    Protected WithEvents pnlChkApproved As System.Web.UI.WebControls.Panel
    Protected WithEvents chkApproved As System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' The edit panel carries its own date lists and day links, suffixed 2, which are separate
    ''' controls from the selection panel's and need their own handlers.
    ''' </summary>
    Protected WithEvents pnlEdit As System.Web.UI.WebControls.Panel
    Protected WithEvents lblTEDate As System.Web.UI.WebControls.Label
    Protected WithEvents ddMonth2 As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddDay2 As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddYear2 As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Img1 As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents lnkPreviousDay2 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkToday2 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNextDay2 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents chkMatchByName As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblEmpProj2 As System.Web.UI.WebControls.Label
    Protected WithEvents lnkEmpProj2Filters As System.Web.UI.WebControls.LinkButton
    Protected WithEvents txtEmpProj2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents lstcmbEmp2 As System.Web.UI.WebControls.Image
    Protected WithEvents lblProjectName As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The project name box is the last control in the edit panel.
    ''' </summary>
    Protected WithEvents txtProjectName As System.Web.UI.WebControls.TextBox

End Class
