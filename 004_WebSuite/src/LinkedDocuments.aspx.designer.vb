Partial Public Class FileAttach_LinkedDocuments

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''pnlCommands control.
    '''</summary>
    Protected WithEvents pnlCommands As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lnkHelp control.
    '''</summary>
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdRefresh control.
    '''</summary>
    Protected WithEvents cmdRefresh As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkRefresh control.
    '''</summary>
    Protected WithEvents lnkRefresh As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdClose control.
    '''</summary>
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkClose control.
    '''</summary>
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''pnlMain control.
    '''</summary>
    Protected WithEvents pnlMain As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblViewBy control.
    '''</summary>
    Protected WithEvents lblViewBy As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddViewBy control.
    '''</summary>
    Protected WithEvents ddViewBy As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblPeriod control.
    '''</summary>
    Protected WithEvents lblPeriod As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddPeriod control.
    '''</summary>
    Protected WithEvents ddPeriod As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Label4 control.
    '''</summary>
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''pnlDateFrom control.
    '''</summary>
    Protected WithEvents pnlDateFrom As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''ddMonthFrom control.
    '''</summary>
    Protected WithEvents ddMonthFrom As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddDayFrom control.
    '''</summary>
    Protected WithEvents ddDayFrom As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddYearFrom control.
    '''</summary>
    Protected WithEvents ddYearFrom As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ImgCalendarFrom control.
    '''</summary>
    Protected WithEvents ImgCalendarFrom As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''lblToday control.
    '''</summary>
    Protected WithEvents lblToday As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''pnlDateTo control.
    '''</summary>
    Protected WithEvents pnlDateTo As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''ddMonthTo control.
    '''</summary>
    Protected WithEvents ddMonthTo As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddDayTo control.
    '''</summary>
    Protected WithEvents ddDayTo As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddYearTo control.
    '''</summary>
    Protected WithEvents ddYearTo As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ImgCalendarTo control.
    '''</summary>
    Protected WithEvents ImgCalendarTo As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''divFromTo control.
    '''</summary>
    Protected WithEvents divFromTo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtFrom control.
    '''</summary>
    Protected WithEvents txtFrom As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lstFromID control.
    '''</summary>
    Protected WithEvents lstFromID As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''Label5 control.
    '''</summary>
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtTo control.
    '''</summary>
    Protected WithEvents txtTo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lstToID control.
    '''</summary>
    Protected WithEvents lstToID As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''lblToday0 control.
    '''</summary>
    Protected WithEvents lblToday0 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''gridLinkedDocuments control.
    '''</summary>
    Protected WithEvents gridLinkedDocuments As Global.System.Web.UI.WebControls.DataGrid
End Class
