' Declares the instance state of a Page subclass: private working values, and protected references
' to server controls that group into a header, tab panels, toolbar buttons, general entry fields,
' summary tables and hidden fields. ASP.NET creates a new page instance for each request, so every
' field here starts at its type's default on each request and keeps nothing across postbacks by
' itself. The WithEvents keyword on the control fields lets methods of the class attach to their
' events with Handles clauses.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Security.Cryptography
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI.HtmlControls
Imports System.Web.WebDev
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web.Services.WebService
Imports System.Web.Script.Serialization

Partial Class Vendor_VendorEdit
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Class-level Dim makes this Private, and like the other plain fields it resets on every
    ''' request; as an Integer it starts at 0.
    ''' </summary>
    Dim fs_MaxRecords As Integer
    ''' <summary>
    ''' Declaring it does not set it to the current date. Until a method assigns it, it holds
    ''' DateTime.MinValue.
    ''' </summary>
    Dim todayDate As DateTime
    ''' <summary>
    ''' Declared without bounds, so it is Nothing until an array is assigned or ReDim'd. Indexing it
    ''' before that throws a NullReferenceException.
    ''' </summary>
    Dim TempDate() As String
    ''' <summary>
    ''' Date is a value type and can never be Nothing. An unassigned value reads as 1/1/0001
    ''' (Date.MinValue).
    ''' </summary>
    Dim ls_remindDate As Date
    Dim ls_empHireDate As Date
    ''' <summary>
    ''' These date-named fields are Strings, not Dates, so they start as Nothing. Calling a method
    ''' such as Trim on one before it is assigned throws.
    ''' </summary>
    Dim ls_empRaiseDate As String
    Dim ls_empReleaseDate As String
    Dim ls_empDate As String
    Dim ls_empImpDate As String
    ''' <summary>
    ''' Both Booleans start False on every request. A value set during one postback is gone on the
    ''' next unless a method stores it somewhere that persists.
    ''' </summary>
    Dim ls_Checked As Boolean
    Dim fSkipDDChange As Boolean
    ''' <summary>
    ''' No New clause here, so the field stays Nothing until a method constructs or assigns a
    ''' clsCustomFields instance.
    ''' </summary>
    Dim objCustomUIVendor As clsCustomFields
    ''' <summary>
    ''' The head and form controls are declared explicitly so that class code can reach them by
    ''' name.
    ''' </summary>
    Protected WithEvents Head1 As System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' These DateTime fields are separate from the txtStartDate and txtEndDate text boxes, which
    ''' hold text. Moving a value between the two forms needs a string conversion in each direction.
    ''' </summary>
    Dim fs_StartDate As DateTime
    Dim fs_EndDate As DateTime
    ''' <summary>
    ''' A HiddenField's Value is rendered into the form and posted back as a string. Unlike the
    ''' plain Dim fields above, these values survive from one request to the next.
    ''' </summary>
    Protected WithEvents hdnPreviousCostRateValue As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnFSDirectMulti As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnConfirmStatus As System.Web.UI.WebControls.HiddenField
    Protected WithEvents CountHiddenField As System.Web.UI.WebControls.HiddenField
    Protected WithEvents currentDateString As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' These tab fields are typed as Panel even though some have btn prefixes. A Panel raises no
    ''' Click event, so any click behaviour has to come from its child controls or from the client
    ''' side.
    ''' </summary>
    Protected WithEvents VendorTabs As System.Web.UI.WebControls.Panel
    Protected WithEvents btnVenGeneral As System.Web.UI.WebControls.Panel
    Protected WithEvents btnVenRate As System.Web.UI.WebControls.Panel
    Protected WithEvents btnVenDetail As System.Web.UI.WebControls.Panel
    Protected WithEvents btnVenAccount As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' Most actions below come as an ImageButton and LinkButton pair. ImageButton.Click passes
    ''' ImageClickEventArgs, which derives from EventArgs, so one handler whose second parameter is
    ''' typed EventArgs can list both controls in its Handles clause.
    ''' </summary>
    Protected WithEvents lnkProjHistory As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrevious As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrevious As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNext As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNext As System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlBottom As System.Web.UI.WebControls.Panel
    Protected WithEvents cmdHelp As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrint As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdLinkFile As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAttachFiles As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClone As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClone As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdGroup As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkGroup As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSave As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNew As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNew As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' A CheckBox's Checked state is posted back with the form, so it keeps the user's choice
    ''' across postbacks.
    ''' </summary>
    Protected WithEvents chkFilters As System.Web.UI.WebControls.CheckBox
    Protected WithEvents cmdTasks As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkTasks As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdViewTasks As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkViewTasks As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Setting a Panel's Visible to False stops the panel and all of its child controls from
    ''' rendering, which is how one panel can hide a whole group of fields at once.
    ''' </summary>
    Protected WithEvents VendorGeneral As System.Web.UI.WebControls.Panel
    Protected WithEvents lblEmpID As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpID As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpSS As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpSS As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpRole As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' A DropDownList raises SelectedIndexChanged on the server only at the next postback, or at
    ''' once if AutoPostBack is set. Either way, the SelectedValue is read from the posted form.
    ''' </summary>
    Protected WithEvents ddEmpRole As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblEmpDep As System.Web.UI.WebControls.Label
    Protected WithEvents txtCompany As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblSubmitTo As System.Web.UI.WebControls.Label
    Protected WithEvents ddSubmitTo As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblEmpName As System.Web.UI.WebControls.Label
    Protected WithEvents ddEmpName As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblEmpFName As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpFName As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpMI As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpMI As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpLName As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpLName As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpManager As System.Web.UI.WebControls.Label
    Protected WithEvents txtMangr As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Image controls raise no server-side click event, so any action tied to clicking these images
    ''' runs outside server event handlers.
    ''' </summary>
    Protected WithEvents imgList As System.Web.UI.WebControls.Image
    Protected WithEvents lblEmpTitle As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpTitle As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpStatus As System.Web.UI.WebControls.Label
    Protected WithEvents ddEmpStatus As System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Numbered labels such as Label94 and Label16 are reached only by these generated names.
    ''' </summary>
    Protected WithEvents Label94 As System.Web.UI.WebControls.Label
    Protected WithEvents txtVendorDefaultGroup As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgLstDefaultGroup As System.Web.UI.WebControls.Image
    Protected WithEvents Label16 As System.Web.UI.WebControls.Label
    Protected WithEvents txtLogin As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpStreet As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpStreet As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtEmpOther3 As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpOther4 As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpOther4 As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmpOther5 As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpOther5 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label76 As System.Web.UI.WebControls.Label
    Protected WithEvents Label78 As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpPerDay As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label79 As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpPerWeek As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label95 As System.Web.UI.WebControls.Label
    Protected WithEvents chkEmpAutoOvertime As System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' This Panel groups the date-range controls and the summary tables that follow.
    ''' </summary>
    Protected WithEvents VendorAccount As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' The DropDownList's selection is posted with the form, alongside the start and end date text
    ''' boxes.
    ''' </summary>
    Protected WithEvents cmbDateShortCuts As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label92 As System.Web.UI.WebControls.Label
    Protected WithEvents txtStartDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label93 As System.Web.UI.WebControls.Label
    Protected WithEvents txtEndDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnRefresh As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkRefresh As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnPrint As System.Web.UI.WebControls.ImageButton
    Protected WithEvents LinkPrint As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' WebControls.Table fields give class code access to the table as a whole. Cells inside it are
    ''' reachable only where they carry their own fields, such as the TableHeaderCell fields below.
    ''' </summary>
    Protected WithEvents Table1 As System.Web.UI.WebControls.Table
    Protected WithEvents Label86 As System.Web.UI.WebControls.Label
    Protected WithEvents Label87 As System.Web.UI.WebControls.Label
    Protected WithEvents Label88 As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Most fields from here with lbl prefixes are TextBox controls, not Labels. Class code sets
    ''' them through Text in the same way, but their values are also posted back with the form.
    ''' </summary>
    Protected WithEvents TotalVendorBillTime As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblVBTime_Total As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblVBTime_Avg As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblAllowedHrs_HOL As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblVBExp_Total As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblVBExp_Avg As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblAllowedHrs_SICK As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblOtherTime_Total As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblOtherTime_Avg As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblAllowedHrs_TOTAL As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblOtherExp_Total As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblOtherExp_Avg As System.Web.UI.WebControls.TextBox
    Protected WithEvents TextBox1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblGrandTotal1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblGrandTotal2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents Table2 As System.Web.UI.WebControls.Table
    Protected WithEvents lblTotalVendorProjects_LABEL As System.Web.UI.WebControls.Label
    Protected WithEvents lblPO As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' TableHeaderCell fields let code change a single header cell, for example its visibility or
    ''' text, without rebuilding the table.
    ''' </summary>
    Protected WithEvents thc_UnbilledAmount As System.Web.UI.WebControls.TableHeaderCell
    Protected WithEvents Label50 As System.Web.UI.WebControls.Label
    Protected WithEvents thc_Unbilledcost As System.Web.UI.WebControls.TableHeaderCell
    Protected WithEvents Label51 As System.Web.UI.WebControls.Label
    Protected WithEvents txtTotalVendorProjects As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblTotalPO As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblUnBilledAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblUnBilledAmt_Cost As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' This table's header cells and the TextBox fields after it come in matching groups, one
    ''' header cell per value text box.
    ''' </summary>
    Protected WithEvents Table3 As System.Web.UI.WebControls.Table
    Protected WithEvents thc_cell1 As System.Web.UI.WebControls.TableHeaderCell
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents thc_cell2 As System.Web.UI.WebControls.TableHeaderCell
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents thc_Profit As System.Web.UI.WebControls.TableHeaderCell
    Protected WithEvents Label6 As System.Web.UI.WebControls.Label
    Protected WithEvents thc_CostofBilled As System.Web.UI.WebControls.TableHeaderCell
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblBilledAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblProfit As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblProfit_Percent As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblBilledCost As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' This table holds a single header cell and a single value field, declared in the two lines
    ''' after it.
    ''' </summary>
    Protected WithEvents Table4 As System.Web.UI.WebControls.Table
    Protected WithEvents TableHeaderCell1 As System.Web.UI.WebControls.TableHeaderCell
    Protected WithEvents Label7 As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotalSpent As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' This Panel wraps the generic HTML element declared next.
    ''' </summary>
    Protected WithEvents VendorHistory As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' HtmlGenericControl stands for a plain HTML element run at the server. Class code can change
    ''' its tag attributes only through its Attributes collection.
    ''' </summary>
    Protected WithEvents ifVendorHistory As System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Like the other hidden fields, these carry string values from the client back to the server
    ''' on each postback.
    ''' </summary>
    Protected WithEvents hdnVenEditFocus As System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtBufferState As System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenField1 As System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtDecPlaces As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' This field is a TextBox rather than a HiddenField, but its Text is posted back in the same
    ''' way.
    ''' </summary>
    Protected WithEvents PanelToShow As System.Web.UI.WebControls.TextBox

End Class
