Partial Public Class Reviewer

    '''<summary>
    '''chkFilters control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkFilters As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''hdnTEOtherCustomLabels control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnTEOtherCustomLabels As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnELOtherCustomLabels control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnELOtherCustomLabels As Global.System.Web.UI.WebControls.HiddenField
End Class
