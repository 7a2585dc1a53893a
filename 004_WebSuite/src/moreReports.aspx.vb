' Declares the page's server controls as WithEvents fields, so handler methods can bind to them
' with Handles clauses, plus one private per-request flag.
Imports System.Data.SqlClient
Imports System.IO.File
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Web.UI


Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' ASP.NET assigns each protected field to the markup control whose ID matches the field name,
    ''' so renaming one without the markup leaves it Nothing.
    ''' </summary>
    Protected WithEvents divcquery As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Label10 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtReportDescription As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label9 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents DataList1 As Global.System.Web.UI.WebControls.DataList
    Protected WithEvents pnlMemorizeReport As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents cmdMemorizeHelp As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkMemorizeHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdMemorizeOk As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkMemorizeOk As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdMemorizeCancel As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkMemorizeCancel As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label36 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents overlayDiv As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Div1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' A HiddenField's value is posted back with the form, so whatever these two hold on the page
    ''' is readable on the server after each postback.
    ''' </summary>
    Protected WithEvents hdnFieldPanelGridTop As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnFieldPanelGridLeft As Global.System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' Each request gets a new page instance, so this flag starts as False every time and is not
    ''' kept across postbacks.
    ''' </summary>
    Private fb_SkipEmployeeControl As Boolean

End Class
