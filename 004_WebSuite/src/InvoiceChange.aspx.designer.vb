Partial Public Class InvoiceChange

    '''<summary>
    '''Head1 control.
    '''</summary>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''Form1 control.
    '''</summary>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''pnlMain control.
    '''</summary>
    Protected WithEvents pnlMain As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''memoTimeStamp control.
    '''</summary>
    Protected WithEvents memoTimeStamp As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''txtChangeMemoTo control.
    '''</summary>
    Protected WithEvents txtChangeMemoTo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkPostSatus control.
    '''</summary>
    Protected WithEvents chkPostSatus As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txt_Template control.
    '''</summary>
    Protected WithEvents txt_Template As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkChangeDateTo control.
    '''</summary>
    Protected WithEvents chkChangeDateTo As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''rbtnPostSatus control.
    '''</summary>
    Protected WithEvents rbtnPostSatus As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''chkChangMemo control.
    '''</summary>
    Protected WithEvents chkChangMemo As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkTemplateTo control.
    '''</summary>
    Protected WithEvents chkTemplateTo As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txt_DateTo control.
    '''</summary>
    Protected WithEvents txt_DateTo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ImgBtnBrowseTemplate control.
    '''</summary>
    Protected WithEvents ImgBtnBrowseTemplate As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''chkChang2ndMemo control.
    '''</summary>
    Protected WithEvents chkChang2ndMemo As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtChange2ndMemoTo control.
    '''</summary>
    Protected WithEvents txtChange2ndMemoTo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''memoTimeStamp2 control.
    '''</summary>
    Protected WithEvents memoTimeStamp2 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''cmdClose control.
    '''</summary>
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''cmdOk control.
    '''</summary>
    Protected WithEvents cmdOk As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkClose control.
    '''</summary>
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkHelp control.
    '''</summary>
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdHelp control.
    '''</summary>
    Protected WithEvents cmdHelp As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkOk control.
    '''</summary>
    Protected WithEvents lnkOk As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''currentDateString control.
    '''</summary>
    Protected WithEvents currentDateString As Global.System.Web.UI.WebControls.HiddenField
End Class
