Partial Public Class ClientBatchChange

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''CountHiddenField control.
    '''</summary>
    Protected WithEvents CountHiddenField As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''txtDecPlaces control.
    '''</summary>
    Protected WithEvents txtDecPlaces As Global.System.Web.UI.WebControls.HiddenField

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
    '''cmdSave control.
    '''</summary>
    Protected WithEvents cmdSave As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkSave control.
    '''</summary>
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdClose control.
    '''</summary>
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkClose control.
    '''</summary>
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''PnlClientBatchChange control.
    '''</summary>
    Protected WithEvents PnlClientBatchChange As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblApplyChangesTo control.
    '''</summary>
    Protected WithEvents lblApplyChangesTo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''optClients control.
    '''</summary>
    Protected WithEvents optClients As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''txtClientSelections control.
    '''</summary>
    Protected WithEvents txtClientSelections As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Image1 control.
    '''</summary>
    Protected WithEvents Image1 As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''PanClient control.
    '''</summary>
    Protected WithEvents PanClient As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''gridClient control.
    '''</summary>
    Protected WithEvents gridClient As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''optClientGroup control.
    '''</summary>
    Protected WithEvents optClientGroup As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''txtClientGroup control.
    '''</summary>
    Protected WithEvents txtClientGroup As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''imgListGroups control.
    '''</summary>
    Protected WithEvents imgListGroups As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''lblChange control.
    '''</summary>
    Protected WithEvents lblChange As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''chkManager control.
    '''</summary>
    Protected WithEvents chkManager As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtClientMgr control.
    '''</summary>
    Protected WithEvents txtClientMgr As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''imgListMangr control.
    '''</summary>
    Protected WithEvents imgListMangr As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''chkClientSince control.
    '''</summary>
    Protected WithEvents chkClientSince As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cmbMonth control.
    '''</summary>
    Protected WithEvents cmbMonth As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cmbDay control.
    '''</summary>
    Protected WithEvents cmbDay As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cmbYear control.
    '''</summary>
    Protected WithEvents cmbYear As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''chkStatus control.
    '''</summary>
    Protected WithEvents chkStatus As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''ddCliStatus control.
    '''</summary>
    Protected WithEvents ddCliStatus As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Div1 control.
    '''</summary>
    Protected WithEvents Div1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblAddressDetails control.
    '''</summary>
    Protected WithEvents lblAddressDetails As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''chkCity control.
    '''</summary>
    Protected WithEvents chkCity As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtClientCity control.
    '''</summary>
    Protected WithEvents txtClientCity As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkClientState control.
    '''</summary>
    Protected WithEvents chkClientState As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtClientState control.
    '''</summary>
    Protected WithEvents txtClientState As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkClientCountry control.
    '''</summary>
    Protected WithEvents chkClientCountry As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtClientCountry control.
    '''</summary>
    Protected WithEvents txtClientCountry As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkClientZIP control.
    '''</summary>
    Protected WithEvents chkClientZIP As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtClientZip control.
    '''</summary>
    Protected WithEvents txtClientZip As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ContactDiv control.
    '''</summary>
    Protected WithEvents ContactDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblContact control.
    '''</summary>
    Protected WithEvents lblContact As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''chkFirstName control.
    '''</summary>
    Protected WithEvents chkFirstName As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtFName control.
    '''</summary>
    Protected WithEvents txtFName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkLastName control.
    '''</summary>
    Protected WithEvents chkLastName As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtLastName control.
    '''</summary>
    Protected WithEvents txtLastName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkPhone control.
    '''</summary>
    Protected WithEvents chkPhone As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtContactPhone control.
    '''</summary>
    Protected WithEvents txtContactPhone As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkFax control.
    '''</summary>
    Protected WithEvents chkFax As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtMainConFax control.
    '''</summary>
    Protected WithEvents txtMainConFax As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkExt control.
    '''</summary>
    Protected WithEvents chkExt As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtMainConExt control.
    '''</summary>
    Protected WithEvents txtMainConExt As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblChaneOtherSettings control.
    '''</summary>
    Protected WithEvents lblChaneOtherSettings As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''chkMI control.
    '''</summary>
    Protected WithEvents chkMI As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtMI control.
    '''</summary>
    Protected WithEvents txtMI As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkSalutation control.
    '''</summary>
    Protected WithEvents chkSalutation As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''ddSalutation control.
    '''</summary>
    Protected WithEvents ddSalutation As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''chkPaymentTerm control.
    '''</summary>
    Protected WithEvents chkPaymentTerm As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''ddClientTerm control.
    '''</summary>
    Protected WithEvents ddClientTerm As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''chkCurrency control.
    '''</summary>
    Protected WithEvents chkCurrency As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''ddClientCurrency control.
    '''</summary>
    Protected WithEvents ddClientCurrency As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''chkMST control.
    '''</summary>
    Protected WithEvents chkMST As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtMainServiceTax control.
    '''</summary>
    Protected WithEvents txtMainServiceTax As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkMET control.
    '''</summary>
    Protected WithEvents chkMET As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtMainExpenseTax control.
    '''</summary>
    Protected WithEvents txtMainExpenseTax As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkExemptTaxes control.
    '''</summary>
    Protected WithEvents chkExemptTaxes As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkEmailInvoice control.
    '''</summary>
    Protected WithEvents chkEmailInvoice As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkJointInvoice control.
    '''</summary>
    Protected WithEvents chkJointInvoice As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkMsgOnInvoices control.
    '''</summary>
    Protected WithEvents chkMsgOnInvoices As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtMsgOnInvoices control.
    '''</summary>
    Protected WithEvents txtMsgOnInvoices As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkMemo control.
    '''</summary>
    Protected WithEvents chkMemo As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtClientMemo control.
    '''</summary>
    Protected WithEvents txtClientMemo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''MemoTextOptions control.
    '''</summary>
    Protected WithEvents MemoTextOptions As Global.System.Web.UI.WebControls.RadioButtonList
End Class
