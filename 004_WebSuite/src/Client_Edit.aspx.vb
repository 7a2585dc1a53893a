' Holds per-request page state as private fields: a custom-fields helper, a record limit, project
' and client text values, and a scratch DataTable.
Imports System.Web.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class Client_Edit
    Inherits System.Web.UI.Page

    Private designerPlaceholderDeclaration As System.Object
    Dim objCustomUIClient As clsCustomFields
    Dim fs_MaxRecords As Integer
    ''' <summary>
    ''' A new Page instance serves each request, so these values are lost on postback unless they
    ''' are set again.
    ''' </summary>
    Dim f_strcmbProj As String
    Dim f_strProjCode As String
    Dim f_strProjPhase As String
    Dim f_strProjectManger As String
    Dim f_strCliID As String
    Dim f_strCliCo As String
    Dim f_strCliSt As String
    Dim f_strCliCity As String
    Dim f_strCliState As String
    Dim f_strCliZip As String
    Dim f_strCliMgr As String
    Dim f_strCliCountry As String
    Dim f_TempDT As DataTable
End Class
