' Declares the vendor edit page's fields and an empty constructor for this partial page class.
Imports System.Drawing
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Math

Partial Public Class Vendor_VendorEdit
    Inherits System.Web.UI.Page

    Dim dt As New DataTable
    ''' <summary>
    ''' Public and initialised to an empty string, so it starts as an empty string rather than
    ''' Nothing.
    ''' </summary>
    Public ls_strRemindersFor As String = ""

    Public Sub New()
    End Sub

End Class
