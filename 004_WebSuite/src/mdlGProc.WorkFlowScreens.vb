' Adds to the mdlGProc module an enum that gives each workflow screen a fixed integer code.
Imports WebSuite.clsGlobal
Imports System.Security.Cryptography
Imports System.Web.HttpContext
Imports System.Web.HttpServerUtility
Imports System.Security.Cryptography.X509Certificates
Imports System.Web.UI.Page
Imports System.Web.UI
Imports System.Web.UI.WebControls


Partial Public Module mdlGProc
    Public Enum enWorkFlowScreens
        ''' <summary>
        ''' Each value is set explicitly, so member order never changes a code; All is zero, the
        ''' enum's default value.
        ''' </summary>
        All = 0
        TimeEntry = 8
        ExpenseLog = 7
        VendorBill = 11
        Purchase_Order = 15
        Invoices = 9
        PTO = 16
    End Enum
End Module
