' Declares the server controls and per-request fields of the ASP.NET page class frmVendorBills.
' Most commands are declared as an ImageButton next to a LinkButton, grouped under panels that
' carry their own title labels and OK, Cancel, Help, Print and Close pairs, along with hidden
' fields, a checkbox and tab links. Every control is declared WithEvents, so handlers in the class
' can bind to their events with Handles clauses. The private fields last only for one request,
' because ASP.NET builds a new page instance each time.
Imports System.Web.UI
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports System.Net.Mail

Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' ASP.NET fills each of these fields from the markup control with the same ID, so a field and
    ''' its ID must be renamed together.
    ''' </summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' ImageButton and LinkButton fields are declared in pairs with matching suffixes, such as
    ''' cmdHelp and lnkHelp; cmdSave has no LinkButton partner.
    ''' </summary>
    Protected WithEvents imgJournal As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnklistProjJournal As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdHelp As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrint As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdWorkFlow As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkWorkFlow As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdTD As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkTD As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSubmit As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSubmit As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdDelete As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkDelete As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdCancel As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkCancel As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSave As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents Panel4 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblTitle As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Panel5 As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' A second set of pairs uses the PORecv infix, and a third set further down uses the TE
    ''' suffix, each with its own OK button and link.
    ''' </summary>
    Protected WithEvents cmdPORecvHelp As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPORecvHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPORecvPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPORecvPrint As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPORecvClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPORecvClose As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdOk As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkOk As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Panel7 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Panel8 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents btnHelpTE As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelpTE As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPrintTE As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnPrintTE As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkCloseTE As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnCloseTE As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents btnOkTE As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkOkTE As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' This panel uses plain Button controls for OK and Cancel rather than image and link pairs.
    ''' </summary>
    Protected WithEvents PnlUnbilledTes As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents LblMsgUnbilledTendEl As Global.System.Web.UI.WebControls.Label
    Protected WithEvents BtnOkPnlMsgOnbilled As Global.System.Web.UI.WebControls.Button
    Protected WithEvents BtnCancelPnlMsgOnbilled As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' HiddenField values travel with the form post, so they can be read on postback, unlike the
    ''' private fields below.
    ''' </summary>
    Protected WithEvents HiddenField1 As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenField2 As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnCancel2 As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' PanelAlert groups a description label, a checkbox and OK and Cancel buttons, and the
    ''' checkbox state is posted back with the form.
    ''' </summary>
    Protected WithEvents PanelAlert As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents chk_DeleteTEndEXP_OnVendorBillDelelete As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblAlertTextDesc As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmdAlertOk As Global.System.Web.UI.WebControls.Button
    Protected WithEvents cmdAlertCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents LblDetails As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Each tab is a Panel paired with a LinkButton.
    ''' </summary>
    Protected WithEvents PanelViewGeneralTab As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkViewGeneralTab As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents PanelViewPreviousBillsTab As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkEPreviousBillsTab As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' hrDetails is an HtmlGenericControl, so it exists on the server only if its markup element
    ''' has runat="server" and a matching id.
    ''' </summary>
    Protected WithEvents hrDetails As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    ''' <summary>
    ''' VendorGuid starts as Guid.Empty on every request and holds a value only if it is set during
    ''' that request.
    ''' </summary>
    Dim VendorGuid As Guid
    ''' <summary>
    ''' These date strings start as Nothing rather than an empty string, so any code that reads them
    ''' must allow for Nothing.
    ''' </summary>
    Dim ls_VBdate As String
    Dim ls_VBduedate As String
    ''' <summary>
    ''' IsClosed is a String, not a Boolean, and starts as Nothing.
    ''' </summary>
    Dim IsClosed As String
    Dim fs_VBInvNumFull As String
    ''' <summary>
    ''' blnDeleteWholeVB is reset to False each time a page instance is created, so a True value set
    ''' on one postback is gone on the next.
    ''' </summary>
    Dim blnDeleteWholeVB As Boolean = False

    ''' <summary>
    ''' The constructor adds nothing to the base Page constructor.
    ''' </summary>
    Public Sub New()
    End Sub
End Class
