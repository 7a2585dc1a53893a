Partial Public Class changePwd

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''pnlTop control.
    '''</summary>
    Protected WithEvents pnlTop As Global.System.Web.UI.WebControls.Panel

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
    '''pnlMiddle control.
    '''</summary>
    Protected WithEvents pnlMiddle As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Label1 control.
    '''</summary>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtID control.
    '''</summary>
    Protected WithEvents txtID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblOldPwd control.
    '''</summary>
    Protected WithEvents lblOldPwd As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtPW control.
    '''</summary>
    Protected WithEvents txtPW As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblNewPwd control.
    '''</summary>
    Protected WithEvents lblNewPwd As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtNewPwd control.
    '''</summary>
    Protected WithEvents txtNewPwd As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblConfirmPwd control.
    '''</summary>
    Protected WithEvents lblConfirmPwd As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtConfirmPwd control.
    '''</summary>
    Protected WithEvents txtConfirmPwd As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblStatus control.
    '''</summary>
    Protected WithEvents lblStatus As Global.System.Web.UI.WebControls.Label
End Class
