' Holds the server-side control fields and per-request working state for a web form page built on
' System.Web.UI.Page. Each WithEvents field gives typed access to one control on the form: a
' search text box, image and link buttons, drop-down lists, labels, an alert panel with OK and
' Cancel buttons, and hidden fields. Next to these sit private data tables and a record limit,
' which are set up again each time a new instance of the page is constructed.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Jayrock.Json.Conversion
Imports Jayrock.Json
Imports System.Web.Services
Partial Public Class ExpenseCodes
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' ASP.NET fills each of these fields with the control whose ID matches the field name while it
    ''' builds the control tree, so they are Nothing before that point. Renaming a field without
    ''' renaming the control's ID breaks the link. WithEvents lets handler methods attach to control
    ''' events with Handles clauses.
    ''' </summary>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents Title As Global.System.Web.UI.HtmlControls.HtmlTitle
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents txtFind As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdFind As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrint As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label11 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddRows As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmdChange As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkChange As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label94 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents imgLstDefaultGroup As Global.System.Web.UI.WebControls.Image
    Protected WithEvents Label9 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddExpenseType As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents DDIncAccntID As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label8 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents DDExpnseAccntID As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Lbl1Other1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Lbl1Other2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Lbl1Other3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblMemo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents memoTimeStamp As Global.System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents Label6 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label7 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblExpCodeTax1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblExpCodeTax2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblExpCodeTax3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblExpPurchaseTax As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lnkHelpEditPanel As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrintEditPanel As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrintEditPanel As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents PanelAlert As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblTextDesc As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmdPnlOk As Global.System.Web.UI.WebControls.Button
    Protected WithEvents cmdPnlCancel As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Hidden fields carry their values through the browser and back on each postback, so script on
    ''' the page can set them and server code reads the posted value as a string.
    ''' </summary>
    Protected WithEvents txtDecPlaces As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents currentDateString As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hidSelectedRow As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnScrollPos As Global.System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' Created empty at construction, so it is never Nothing, but it has no columns or rows until
    ''' code fills it.
    ''' </summary>
    Private dt As New DataTable
    ''' <summary>
    ''' As an Integer this starts at 0 until assigned, so any read before assignment sees a limit of
    ''' zero.
    ''' </summary>
    Private fs_MaxRecords As Integer    'max records to display in grid
    ''' <summary>
    ''' Unlike dt, both of these tables start as Nothing, so code must check or assign them before
    ''' use.
    ''' </summary>
    Dim dtCustomLabel As DataTable = Nothing
    Dim dtCusttomListDet As DataTable = Nothing
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' The runtime builds a new page object for every request, so values kept in these fields last
    ''' only for that request and are not carried across postbacks.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
