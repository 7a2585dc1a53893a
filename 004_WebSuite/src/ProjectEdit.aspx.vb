' Declares the server-side state of an ASP.NET page class. It holds protected WithEvents fields
' for the form, panels, image and link buttons, labels, text boxes, check boxes and hidden fields,
' plus four private fields for a record count, an OLE DB adapter, a SQL string and a custom-fields
' object. ASP.NET fills each protected control field from the markup control whose ID matches, so
' renaming a field or its markup ID breaks that link. WithEvents lets Handles clauses elsewhere in
' this partial class attach handlers to these controls. A new page instance is built for each
' request, so the private fields start empty each time, while hidden-field values travel with the
' posted form.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.Hosting
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.OleDb
Imports System.Data
Imports clsControlPanel
Imports WebSuite.clsUtility
Imports System.Web.Script.Serialization
Imports System.Drawing
Imports WebSuite.clsGlobal
Imports clsProjectFinancial

Partial Public Class Project_ProjectEdit
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Every control field is Protected so the page class generated from the markup, which derives
    ''' from this class, can assign it. The declared type must be compatible with the control type
    ''' in the markup, or loading the page fails.
    ''' </summary>
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlBottom As System.Web.UI.WebControls.Panel
    Protected WithEvents cmdPrint As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdLinkFile As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAttachFiles As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSave As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton
    Protected WithEvents chkFilters As System.Web.UI.WebControls.CheckBox
    Protected WithEvents cmdViewTasks As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkViewTasks As System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlTab As System.Web.UI.WebControls.Panel
    Protected WithEvents lnkProjHistory As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkAssign As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkProjJournal As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrevious As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrevious As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNext As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNext As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents lblProjSettelement As System.Web.UI.WebControls.Label
    Protected WithEvents listlinkMgr As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnklistClient As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblStreet2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblProject As System.Web.UI.WebControls.Label
    Protected WithEvents lblProjCode As System.Web.UI.WebControls.Label
    Protected WithEvents lblProjPhase As System.Web.UI.WebControls.Label
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents Label5 As System.Web.UI.WebControls.Label
    Protected WithEvents lblProjState As System.Web.UI.WebControls.Label
    Protected WithEvents Label6 As System.Web.UI.WebControls.Label
    Protected WithEvents lblProjZip As System.Web.UI.WebControls.Label
    Protected WithEvents Label11 As System.Web.UI.WebControls.Label
    Protected WithEvents Label12 As System.Web.UI.WebControls.Label
    Protected WithEvents Label14 As System.Web.UI.WebControls.Label
    Protected WithEvents lblEstimate As System.Web.UI.WebControls.Label
    Protected WithEvents Label16 As System.Web.UI.WebControls.Label
    Protected WithEvents Label17 As System.Web.UI.WebControls.Label
    Protected WithEvents Label18 As System.Web.UI.WebControls.Label
    Protected WithEvents txtContAmtHide As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblFixedFee As System.Web.UI.WebControls.Label
    Protected WithEvents lblPercent As System.Web.UI.WebControls.Label
    Protected WithEvents txtFixedFee As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' A CheckBox posts a value only when it is checked. An unchecked box sends nothing, and
    ''' ASP.NET reads that absence as False on postback, so these flags always come back as True or
    ''' False and never as missing.
    ''' </summary>
    Protected WithEvents chkStopatLimit As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkCtrlHrs As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkCtrlUnits As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkUnPostTEEL As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkACRateSwitch As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkUse_ACfromBudgetOnly As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkUse_ECfromBudgetOnly As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkUseEmpfromBudg As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMSTExcServiceTax As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkUnPostEL As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkautoappEL As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkautoappTE As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowGSTOnInvoices As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMETExcExpenseTax As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkProjectMemo As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkTEMemoRequired As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkELMemoRequired As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkAlwaysShowBR As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkTaxExempted As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkExpensePartOfContract As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ChkShowAccountSummaryOnInvoices As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ChkPCOff As System.Web.UI.WebControls.CheckBox
    Protected WithEvents pnlHistory As System.Web.UI.WebControls.Panel
    Protected WithEvents ifProjectHistory As System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Hidden fields carry strings between browser script and the server across a postback. Value
    ''' is always a String, so numeric or flag content has to be parsed when it is read.
    ''' </summary>
    Protected WithEvents hdnGetClientSFSnEFSConfirm As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Although the prefix suggests a text box, txtDecPlaces is a HiddenField, so its content is in
    ''' Value rather than Text.
    ''' </summary>
    Protected WithEvents txtDecPlaces As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hiddenProPercentComp As System.Web.UI.WebControls.HiddenField

    Protected WithEvents txtBufferState As System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' HiddenField1 is declared as a TextBox, so its content is in Text, not Value.
    ''' </summary>
    Protected WithEvents HiddenField1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtTemp As System.Web.UI.WebControls.TextBox
    Protected WithEvents lnkRetainerInvoice1 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkRetainerInvoice2 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkRetainerInvoice3 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents hiddenconfirmRetainerInvoice As System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtRulesPanelFlag As System.Web.UI.WebControls.TextBox
    Protected WithEvents hdnSetFocus As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnPrjPhasesStatusChange As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnContractAmountChanged As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnPrjPhasesCustomInvoicenoChange As System.Web.UI.WebControls.HiddenField
    Protected WithEvents currentDateString As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnPrevContractAmtValue As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnContAmtChangeForPhases As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnContractAmountPhaseChanged As System.Web.UI.WebControls.HiddenField
    Protected WithEvents ContractAmountValue As System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' A class-level Dim is Private. This field starts at 0 on every request until code assigns it.
    ''' </summary>
    Dim fs_MaxRecords As Integer
    ''' <summary>
    ''' This field is Nothing until an adapter is created. As an instance field it lasts only for
    ''' the current request, so it cannot carry a connection or data between postbacks.
    ''' </summary>
    Dim dAdapterDest As OleDbDataAdapter
    ''' <summary>
    ''' This field is Nothing until assigned, and it is rebuilt on each request like the other
    ''' private fields, so a query string set during one postback is gone on the next.
    ''' </summary>
    Dim lsSQL As String
    ''' <summary>
    ''' This field starts as Nothing, so any member access before it is assigned raises a
    ''' NullReferenceException.
    ''' </summary>
    Dim objCustomUIProject As clsCustomFields
End Class
