' Declares an ASP.NET page class whose instance fields hold data tables, a data set, a list and
' flags, with an empty constructor.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext
Imports System.Math
Imports Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared

Partial Public Class Project_ProjectEdit
    Inherits System.Web.UI.Page
    Dim dt As New DataTable
    Dim f_dtProject As New DataTable
    Dim DS_Contract_Pricing As DataSet
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so string operations on it work before it is
    ''' assigned.
    ''' </summary>
    Public ls_HierarcyData As String = String.Empty
    Dim FSChildNodes As New ArrayList
    ''' <summary>
    ''' ASP.NET builds a new page instance for each request, so this and the other fields reset on
    ''' every postback.
    ''' </summary>
    Public fs_isUpdate As Boolean = False
    Dim SaveLaborCodeFlag As Boolean

    Public Sub New()
    End Sub

End Class
