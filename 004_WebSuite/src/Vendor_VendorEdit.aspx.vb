' Sets up the vendor edit page's custom-field helper during page initialization, giving it five
' text boxes, a module ID and the postback state.
Imports System.Web.UI.WebControls

Partial Class Vendor_VendorEdit
    Inherits System.Web.UI.Page

    Protected Sub Page_Init(sender As Object, e As System.EventArgs) Handles Me.Init
        gi_CustomCount = 5
        objCustomUIVendor = New clsCustomFields
        ' The five boxes here agree with the count of 5 set above.
        objCustomUIVendor.CustomTextBoxes = New TextBox() {txtEmpOther1, txtEmpOther2, txtEmpOther3, txtEmpOther4, txtEmpOther5}
        objCustomUIVendor.CustomModuleID = "Vendor" 'Change the Custom Module ID here appropriately
        objCustomUIVendor.IsPagePostBack = Page.IsPostBack
    End Sub

End Class
