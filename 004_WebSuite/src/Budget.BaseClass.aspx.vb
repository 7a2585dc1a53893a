Imports Jayrock.Json
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Net.Mail
Imports System.Math
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Web.Configuration
Imports System.Web.UI.HtmlControls

Imports System.Web.Mail
Imports System.Web.UI.Page
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class Budget
    Inherits System.Web.UI.Page

End Class
