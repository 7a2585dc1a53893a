' Resolves the report template path for each invoice type and statement type and stores it in a
' Hashtable supplied by the caller. Each entry is read through gf_GetSettings on the session
' connection, with a default path passed in for each setting. A table that already has entries is
' taken as loaded and returned at once, so the settings are read only while the table is empty.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Data.OleDb
Imports System.Web.HttpContext
Imports System.Security.Cryptography
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared

Partial Public Class InvReview
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The table is passed ByRef: on any exception, including a Nothing argument failing on Count,
    ''' the caller's variable is set to Nothing and the function returns False. Otherwise it returns
    ''' True.
    ''' </summary>
    Private Function ff_getInvoiceTemplatesIntoHasTable(ByRef hTable_Invoices As Hashtable) As Boolean
        Try
            ' Because filling happens only while the table is empty, Add never meets a duplicate
            ' key, since the keys below are all distinct.
            If hTable_Invoices.Count <> 0 Then Return True
            Dim OleDbCon As OleDbConnection = Session("cnGlobal")

            ' Each key is the setting name prefixed with "ls_". Fixed invoices default to their
            ' own template, and most other types fall back to the hourly invoice template.
            hTable_Invoices.Add("ls_REPORTS_FIXEDINV", gf_GetSettings(OleDbCon, "REPORTS_FIXEDINV", "Fixed Invoices\Fixed Invoice.rpc", False, ""))
            hTable_Invoices.Add("ls_REPORTS_HOURLYINV", gf_GetSettings(OleDbCon, "REPORTS_HOURLYINV", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
            hTable_Invoices.Add("ls_REPORTS_HNTEINV", gf_GetSettings(OleDbCon, "REPORTS_HNTEINV", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
            hTable_Invoices.Add("ls_REPORTS_MARKETINGINV", gf_getSettings(OleDbCon, "REPORTS_MARKETINGINV", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
            hTable_Invoices.Add("ls_REPORTS_OVERHEADINV", gf_getSettings(OleDbCon, "REPORTS_OVERHEADINV", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
            hTable_Invoices.Add("ls_REPORTS_PERCENTAGEINV", gf_getSettings(OleDbCon, "REPORTS_PERCENTAGEINV", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
            hTable_Invoices.Add("ls_REPORTS_RECURRINGINV", gf_getSettings(OleDbCon, "REPORTS_RECURRINGINV", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
            hTable_Invoices.Add("ls_REPORTS_RNTEINV", gf_getSettings(OleDbCon, "REPORTS_RNTEINV", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
            hTable_Invoices.Add("ls_REPORTS_MANUALINV", gf_getSettings(OleDbCon, "REPORTS_MANUALINV", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
            hTable_Invoices.Add("ls_REPORTS_JOINTINV", gf_getSettings(OleDbCon, "REPORTS_JOINTINV", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
            hTable_Invoices.Add("ls_REPORTS_COSTPLUSINV", gf_getSettings(OleDbCon, "REPORTS_COSTPLUSINV", "Hourly Invoices\Hourly Invoice.rpc", False, ""))

            ' Keys ending in ST hold the statement templates, in parallel with the invoice keys
            ' above.
            hTable_Invoices.Add("ls_REPORTS_FIXEDST", gf_getSettings(OleDbCon, "REPORTS_FIXEDST", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
            hTable_Invoices.Add("ls_REPORTS_HOURLYST", gf_getSettings(OleDbCon, "REPORTS_HOURLYST", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
            hTable_Invoices.Add("ls_REPORTS_HNTEST", gf_getSettings(OleDbCon, "REPORTS_HNTEST", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
            hTable_Invoices.Add("ls_REPORTS_MARKETINGST", gf_getSettings(OleDbCon, "REPORTS_MARKETINGST", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
            hTable_Invoices.Add("ls_REPORTS_OVERHEADST", gf_getSettings(OleDbCon, "REPORTS_OVERHEADST", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
            hTable_Invoices.Add("ls_REPORTS_PERCENTAGEST", gf_getSettings(OleDbCon, "REPORTS_PERCENTAGEST", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
            hTable_Invoices.Add("ls_REPORTS_RECURRINGST", gf_getSettings(OleDbCon, "REPORTS_RECURRINGST", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
            hTable_Invoices.Add("ls_REPORTS_RNTEST", gf_getSettings(OleDbCon, "REPORTS_RNTEST", "Hourly Invoices\Hourly Invoice.rpc", False, ""))
            ' The manual statement is the only entry whose default is a Billing .rpt report rather
            ' than an .rpc template.
            hTable_Invoices.Add("ls_REPORTS_MANUALST", gf_getSettings(OleDbCon, "REPORTS_MANUALST", "Billing\Statement(by project).rpt", False, ""))
            hTable_Invoices.Add("ls_REPORTS_RETAINERINVOICE", gf_getSettings(OleDbCon, "REPORTS_RETAINERINVOICE", "Hourly Invoices\Hourly Invoice.rpc", False, ""))

        Catch ex As Exception
            hTable_Invoices = Nothing
            Return False
        Finally

        End Try
        Return True
    End Function
 
End Class
