Imports System.Web.Configuration

Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Web.UI.HtmlControls
Imports System.Web.Mail
Imports Jayrock.Json.Conversion
Imports System.Drawing.Color
Imports System.Web.Script.Serialization
Imports System.Net.Mail


Partial Public Class InvReview
    Inherits System.Web.UI.Page

#Region "Page Designer"




#End Region


End Class
