' Fills the employee security dropdown with each distinct setting name in EmpSecurityTemplate,
' read through the connection kept in session state.
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class Vendor_VendorEdit
    Inherits System.Web.UI.Page

    Private Sub fp_FillEmpSecurity()
        Dim lData As DataTable
        Dim lSql As String = ""

        lSql = "SELECT DISTINCT SettingName FROM EmpSecurityTemplate;"

        ' The session entry must hold an OleDbConnection, or the cast throws.
        Dim lConn As OleDbConnection = CType(Session("cnGlobal"), OleDbConnection)
        lData = mdlGProc.gf_GetDataTable2(lConn, lSql)
        ' Text and value are both the setting name, so the selected value is the name itself.
        ddEmpSecurity.DataTextField = "SettingName"
        ddEmpSecurity.DataValueField = "SettingName"
        ddEmpSecurity.DataSource = Nothing
        ddEmpSecurity.DataSource = lData
        ddEmpSecurity.DataBind()

    End Sub

End Class
