' Gives the Client_Edit page an empty constructor and one DataTable field.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports System.Data

Partial Public Class Client_Edit
    Inherits System.Web.UI.Page

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Each page instance starts with its own new, empty table.
    ''' </summary>
    Dim dt As New DataTable
End Class
