' Declares, as protected WithEvents fields of a Page-derived partial class, the server controls of
' one web form: labels, text boxes, check boxes, drop-down lists, link and image buttons, images
' and a panel. No methods are declared here. At request time ASP.NET assigns each field the markup
' control whose ID matches its name. A field with no matching ID stays Nothing. Because the fields
' are WithEvents, methods of this class can handle their events through Handles clauses.
#Region "Imports statements "

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

#End Region

Partial Public Class TC1_AJAX
    Inherits Page

#Region "Web Form Designer Generated Code"

    ''' <summary>
    ''' Fields with a 2 suffix, such as lnkToday2, ddYear2 and lblEmpProj2, are separate controls
    ''' from similarly named unsuffixed ones such as lblEmpProj and lstcmbEmp1. Updating one does
    ''' not change the other.
    ''' </summary>
    Protected WithEvents lnkToday2 As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' A CheckBox raises CheckedChanged only on a postback. Unless AutoPostBack is set, that
    ''' postback comes from another control, such as a button.
    ''' </summary>
    Protected WithEvents chkSubmit As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ddYear2 As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddDay2 As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblTEDate As System.Web.UI.WebControls.Label
    Protected WithEvents lblEmpProj2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblActivityID As System.Web.UI.WebControls.Label
    Protected WithEvents lblTEDescription As System.Web.UI.WebControls.Label
    Protected WithEvents txtTEDescription As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblClassification As System.Web.UI.WebControls.Label
    Protected WithEvents txtClassification As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' This field is typed as a WebControls Image, not a list control, so it holds no items or
    ''' selection. The same is true of lstcmbEmp1, lstcmbEmp2, lstActivity, lstIncomeAccount and
    ''' lstExpenseAccount. An Image raises no server Click event.
    ''' </summary>
    Protected WithEvents lstClassification As System.Web.UI.WebControls.Image
    Protected WithEvents lblaHours As System.Web.UI.WebControls.Label
    Protected WithEvents lblTEHours As System.Web.UI.WebControls.Label
    Protected WithEvents lblTECostRate As System.Web.UI.WebControls.Label
    Protected WithEvents lblTEBillRate As System.Web.UI.WebControls.Label
    Protected WithEvents lblTETax1 As System.Web.UI.WebControls.Label
    Protected WithEvents lblTETax2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblTETax3 As System.Web.UI.WebControls.Label
    Protected WithEvents lblProjectName As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' TextBox.Text is always a String, and it is empty when nothing was entered. Numeric fields
    ''' such as hours and rates therefore need parsing that copes with "" and non-numeric input.
    ''' </summary>
    Protected WithEvents txtaHours As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtTEHours As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtTECostRate As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtTEBillRate As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtTETax1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtTETax2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtTETax3 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtProjectName As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkBillable As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkOT As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkXtra As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkComp As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkBillStatus As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtTEMemo As System.Web.UI.WebControls.TextBox
    Protected WithEvents lnkEmpProj2Filters As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' When a DropDownList has no items, SelectedValue returns an empty string, so code that reads
    ''' it must handle that case.
    ''' </summary>
    Protected WithEvents ddStopTime As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lnkPreviousDay2 As System.Web.UI.WebControls.LinkButton
    Protected WithEvents ddMonth2 As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lnkActivityFilters As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents lblOther1 As System.Web.UI.WebControls.Label
    Protected WithEvents lblVB As System.Web.UI.WebControls.Label
    Protected WithEvents txtOther1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblOther2 As System.Web.UI.WebControls.Label
    Protected WithEvents txtOther2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblOther3 As System.Web.UI.WebControls.Label
    Protected WithEvents txtOther3 As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkFlag1 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkFlag2 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkFlag3 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMatchByName As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lstcmbEmp2 As System.Web.UI.WebControls.Image
    Protected WithEvents lstActivity As System.Web.UI.WebControls.Image
    ''' <summary>
    ''' Img1 and memoTimeStamp are HtmlControls HtmlImage elements, not WebControls. They expose
    ''' properties such as Src and Alt and raise no server-side click.
    ''' </summary>
    Protected WithEvents Img1 As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents imgVB As System.Web.UI.WebControls.Image
    Protected WithEvents chkMemoOnInvoice As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMemoOnJournal As System.Web.UI.WebControls.CheckBox
    Protected WithEvents memoTimeStamp As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents lblTEOther1 As System.Web.UI.WebControls.Label
    Protected WithEvents txtTEOther1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtIncomeAccount As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExpenseAccount As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblIncomeAcount As System.Web.UI.WebControls.Label
    Protected WithEvents lblExpenseAccount As System.Web.UI.WebControls.Label
    Protected WithEvents lstIncomeAccount As System.Web.UI.WebControls.Image
    Protected WithEvents lstExpenseAccount As System.Web.UI.WebControls.Image
    Protected WithEvents chkApproved As System.Web.UI.WebControls.CheckBox
    Protected WithEvents pnlViewBy As System.Web.UI.WebControls.Panel
    Protected WithEvents lblViewBy As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' SelectedIndexChanged is raised only when the selection differs from the one saved for the
    ''' previous request.
    ''' </summary>
    Protected WithEvents cmbViewBy As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblEmpProj As System.Web.UI.WebControls.Label
    Protected WithEvents LnkEmpProjFilters As System.Web.UI.WebControls.LinkButton
    Protected WithEvents txtEmpProj As System.Web.UI.WebControls.TextBox
    Protected WithEvents lstcmbEmp1 As System.Web.UI.WebControls.Image
    ''' <summary>
    ''' cmdPrevious and lnkPrevious both post back and raise Click. The ImageButton passes
    ''' ImageClickEventArgs carrying the click coordinates, and the LinkButton passes plain
    ''' EventArgs.
    ''' </summary>
    Protected WithEvents cmdPrevious As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrevious As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNext As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNext As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblCompany As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' On postback, Text takes the posted form value unless ReadOnly is True. In that case the
    ''' posted value is ignored.
    ''' </summary>
    Protected WithEvents txtTEID As System.Web.UI.WebControls.TextBox

#End Region

End Class
