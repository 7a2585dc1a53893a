' Declares the fields of an ASP.NET page class; being a partial class, its other members may sit
' in other files, and a new page instance per request means these values don't survive postbacks.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI

Imports System.Web.UI.WebControls

Imports WebSuite.Ajax


Imports clsGeneral
Imports clsGeneralMP
Imports clsBO_POP
Imports clsGeneralPOP

Imports System.Web.Configuration
Imports System.Web.UI.DataVisualization.Charting
Imports WebSuite.HighCharts
Imports System.Web



Partial Public Class Employee_EmployeeView
    Inherits System.Web.UI.Page


    Dim fs_MaxRecords As Integer
    Dim todayDate As Date

    Dim TempDate() As String
    ''' <summary>
    ''' These dates are held as strings, not Date values.
    ''' </summary>
    Dim ls_empHireDate As String
    Dim ls_empRaiseDate As String
    Dim ls_empReleaseDate As String
    Dim ls_empDate As String
    Dim ls_empImpDate As String
    Dim ls_Checked As Boolean

    ''' <summary>
    ''' Declared without New, this stays Nothing until assigned.
    ''' </summary>
    Dim objCustomUIEmployee As clsCustomFields

End Class
