' This page works out the start and end of a reporting period from a dropdown choice, and handles
' a row selection in the invoice grid. On selection it copies that row's values into view state
' and session, points the parent frame at the journal page for that invoice, and picks which
' invoice report template to use. Session values written early in the selection routine are read
' back later in it to choose the template. It also offers a shared web method that turns a data
' store's rows for an invoice number into an array of display objects, and it binds an empty
' four-column table to the payment history grid.
Imports WebSuite
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Web.UI
Imports System
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.Mail
Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing.Color
Imports System.Math
Imports System.Data.SqlClient
Partial Public Class CollectionInvoices
    Inherits System.Web.UI.Page

#Region "   VARIABLE DECLARATIONS AND DEFINITIONS   "




#End Region


#Region "   PERIODS   "
    'Function to work out the start and end dates depending on what the user selects as period
    Private Sub fp_FillDatedd()
        ' Every case follows one pattern: move back to day 1 of a month, add one month, then
        ' subtract one day to reach that month's last day.
        Dim ldtSDt As DateTime
        Dim ldtEdt As DateTime
        Dim lintDayOfWeek As Integer

        With ddPTOPeriod
            Select Case .SelectedValue.ToString.ToUpper
                Case "ALL"
                Case "THIS MONTH"
                    ldtSDt = DateTime.Now.ToString
                    ldtEdt = DateTime.Now.ToString
                    ' Despite the name, this holds the day of the month minus one. On day 17 it is
                    ' 16, so subtracting 16 days reaches day 1. One month later less one day is
                    ' then the last day of that month.
                    lintDayOfWeek = Val(DatePart(DateInterval.Day, ldtSDt)) - 1
                    ldtSDt = DateAdd(DateInterval.Day, (-1 * lintDayOfWeek), ldtSDt)
                    ldtEdt = DateAdd(DateInterval.Month, 1, ldtSDt)
                    ldtEdt = DateAdd(DateInterval.Day, -1, ldtEdt)
                ' This is the same month arithmetic, started from a date one month back, so both
                ' dates fall in the previous calendar month.
                Case "LAST MONTH"
                    ldtSDt = DateAdd(DateInterval.Month, -1, Now).ToString
                    ldtEdt = DateAdd(DateInterval.Month, -1, Now).ToString
                    lintDayOfWeek = Val(DatePart(DateInterval.Day, ldtSDt)) - 1
                    ldtSDt = DateAdd(DateInterval.Day, (-1 * lintDayOfWeek), ldtSDt)
                    ldtEdt = DateAdd(DateInterval.Month, 1, ldtSDt)
                    ldtEdt = DateAdd(DateInterval.Day, -1, ldtEdt)
                ' The start is a fixed early date built by the helper. The end becomes the last
                ' day of the previous month.
                Case "AS OF LAST MONTH"
                    ldtSDt = gf_ConvertDateToString("1", "1", "1970")
                    ldtEdt = DateAdd(DateInterval.Month, -1, Now).ToString
                    lintDayOfWeek = Val(DatePart(DateInterval.Day, ldtEdt)) - 1
                    ldtEdt = DateAdd(DateInterval.Day, (-1 * lintDayOfWeek), ldtEdt)
                    ldtEdt = DateAdd(DateInterval.Month, 1, ldtEdt)
                    ldtEdt = DateAdd(DateInterval.Day, -1, ldtEdt)
                ' On day 40 of the year, 39 days are subtracted, which gives the first day of the
                ' year. The end is today.
                Case "THIS YEAR TO DATE"
                    ldtSDt = DateAdd(DateInterval.Day, -Today.DayOfYear + 1, Today)
                    ldtEdt = Now.ToShortDateString
                ' Twelve months after the first day of the year, less one day, is the year's last
                ' day.
                Case "THIS YEAR"
                    ldtSDt = DateAdd(DateInterval.Day, -Today.DayOfYear + 1, Today)
                    ldtEdt = DateAdd(DateInterval.Month, 12, ldtSDt)
                    ldtEdt = DateAdd(DateInterval.Day, -1, ldtEdt)
                ' The fiscal year start is read from session, so it must have been stored there
                ' before this runs.
                Case "THIS FISCAL YEAR TO DATE"
                    ldtSDt = Session("gs_CoFYBeginDate")
                    ldtEdt = Now.ToShortDateString
                Case "THIS FISCAL YEAR"
                    ldtSDt = Session("gs_CoFYBeginDate")
                    ldtEdt = DateAdd(DateInterval.Month, 12, ldtSDt)
                    ldtEdt = DateAdd(DateInterval.Day, -1, ldtEdt)
                ' First the previous month's range is built, then the start moves back one more
                ' month. The range covers two whole months ending with last month.
                Case "LAST 2 MONTHS"
                    ldtSDt = DateAdd(DateInterval.Month, -1, Now).ToString
                    ldtEdt = DateAdd(DateInterval.Month, -1, Now).ToString
                    lintDayOfWeek = Val(DatePart(DateInterval.Day, ldtSDt)) - 1
                    ldtSDt = DateAdd(DateInterval.Day, (-1 * lintDayOfWeek), ldtSDt)
                    ldtEdt = DateAdd(DateInterval.Month, 1, ldtSDt)
                    ldtEdt = DateAdd(DateInterval.Day, -1, ldtEdt)
                    ldtSDt = DateAdd(DateInterval.Month, -1, ldtSDt).ToString
                ' This matches the two-month case, but the start moves back two months, giving
                ' three whole months.
                Case "LAST 3 MONTHS"
                    ldtSDt = DateAdd(DateInterval.Month, -1, Now).ToString
                    ldtEdt = DateAdd(DateInterval.Month, -1, Now).ToString
                    lintDayOfWeek = Val(DatePart(DateInterval.Day, ldtSDt)) - 1
                    ldtSDt = DateAdd(DateInterval.Day, (-1 * lintDayOfWeek), ldtSDt)
                    ldtEdt = DateAdd(DateInterval.Month, 1, ldtSDt)
                    ldtEdt = DateAdd(DateInterval.Day, -1, ldtEdt)
                    ldtSDt = DateAdd(DateInterval.Month, -2, ldtSDt).ToString
                ' "ALL" and "CUSTOM" assign nothing, so both dates keep the DateTime default.
                Case "CUSTOM"
            End Select
            If ddPTOPeriod.SelectedValue.ToString.ToUpper <> "ALL" Then
            End If

        End With

    End Sub


#End Region


#Region " *** FUNCTIONS *** "
    ''' <summary>
    ''' This function is used to check if the object that is passed to it is DBNULL
    ''' </summary>
    Protected Function ff_IsNull(ByVal objParam As Object) As Boolean
        ' DBNull gives False. Any other value is converted to Boolean on return: "True" or a
        ' non-zero number gives True. A value that cannot convert throws, and the catch turns that
        ' into False.
        Try
            If IsDBNull(objParam) Then
                Return False
            Else
                Return objParam
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "Implementation of CR Button"

    ''' <summary>
    ''' The selected row is read from the grid's SelectedIndex, not from the item passed in.
    ''' </summary>
    Protected Sub gridIR_SelectedIndexChanged(ByVal ldgi_DataGridItem As System.Web.UI.WebControls.DataGridItem, ByVal e As System.EventArgs)
        fp_FloodSessionVariables()
    End Sub

    ''' <summary>
    ''' The fixed cell positions 4, 32, 33, 39, 40 and 41 must match the grid's column order, or the
    ''' wrong values land in session.
    ''' </summary>
    Private Sub fp_FloodSessionVariables()
        Try
            ' The invoice number comes from the row's text box and the transaction ID from its
            ' hidden field. Both need SelectedIndex to point at a valid row.
            ViewState("fs_InvoiceNo") = CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceNo"), TextBox).Text
            ViewState("lsTransID") = CType(gridIR.Items(gridIR.SelectedIndex).FindControl("hdnTransactionID"), HiddenField).Value
            Session("IsLateFeeInvoice") = gridIR.SelectedItem.Cells(39).Text
            Session("IR_ContractType") = gridIR.SelectedItem.Cells(40).Text
            Session("IR_ProjectIDPassedToJournal") = gridIR.SelectedItem.Cells(4).Text
            Session("IR_InvNum") = CType(gridIR.SelectedItem.FindControl("txtInvoiceNo"), TextBox).Text
            ' This copies the transaction ID from view state into session so code outside this
            ' page request can read it.
            Session("IR_TransID") = ViewState("lsTransID")
            Session("IR_IsJointInv") = gridIR.SelectedItem.Cells(32).Text
            Session("IR_IsManualInv") = gridIR.SelectedItem.Cells(33).Text
            ' Empty DataGrid cells render as "&nbsp;", so stripping it leaves an empty type.
            Session("IR_ProjectInvoiceType") = gridIR.SelectedItem.Cells(41).Text.Trim().Replace("&nbsp;", "")

            ' Some rows may not render a template box. Appending "" keeps the stored value a
            ' string.
            If CType(gridIR.SelectedItem.FindControl("txtInvoiceTemplate"), TextBox) IsNot Nothing Then
                Session("IR_ProjectInvoiceFile") = CType(gridIR.SelectedItem.FindControl("txtInvoiceTemplate"), TextBox).Text + ""
            End If

            ' The script is registered before the template is chosen; if a later step throws, the
            ' catch passes the error on so the page fails. The invoice number is
            ' URL-encoded and then script-encoded, so it fits both the query string and the
            ' single-quoted script literal.
            Page.ClientScript.RegisterClientScriptBlock(GetType(CollectionInvoices), "Alert Message", "<script language=Javascript>" & "parent.document.getElementById('f2').src='Collection_Journal.aspx?pInvNum=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(CStr(Session("IR_InvNum")))) & "&jProjectID=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(gridIR.SelectedItem.Cells(4).Text)) & "';</script>")

            ' This session value and the manual and joint flags hold cell text, and comparing them
            ' with True converts that text to Boolean. Any text other than "True" or "False"
            ' throws, and the catch then passes the error on with the template left unset.
            If Session("IsLateFeeInvoice") = True Then
                Session("IR_ProjectInvoiceType") = "Standard"
            End If
            ' A late-fee row was just set to "Standard", so it enters this branch even when it has
            ' a template file, as long as its contract type is not empty. Every row handled here
            ' is marked "Custom". A manual invoice takes the fixed finance-charge report if it is
            ' a late fee, and otherwise the manual-invoice setting. A joint invoice takes the
            ' joint-invoice setting. Any other row uses its own template text, or a lookup when
            ' that text is blank or missing.
            If (Session("IR_ProjectInvoiceFile") = "" Or Session("IR_ProjectInvoiceType") = "Standard") AndAlso Session("IR_ContractType") <> "" Then
                Session("IR_ProjectInvoiceType") = "Custom"
                If Session("IR_IsManualInv") = True Then
                    If Session("IsLateFeeInvoice") = True Then
                        Session("IR_ProjectInvoiceFile") = "Manual Invoices\Finance Charge Invoice.rpc"
                    Else
                        Session("IR_ProjectInvoiceFile") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_MANUALINV", "", False, "") + ""
                    End If
                    Exit Sub
                ElseIf Session("IR_IsJointInv") = True Then
                    Session("IR_ProjectInvoiceFile") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_JOINTINV", "", False, "") + ""
                    Exit Sub
                Else
                    If gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceTemplate") IsNot Nothing Then
                        If CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceTemplate"), TextBox).Text.Trim = "" Then
                            Session("IR_ProjectInvoiceFile") = ff_GetInvoiceTemplate(gridIR.SelectedItem.Cells(4).Text, CType(gridIR.SelectedItem.FindControl("txtInvoiceNo"), TextBox).Text)
                        Else
                            Session("IR_ProjectInvoiceFile") = CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceTemplate"), TextBox).Text
                        End If
                    Else
                        Session("IR_ProjectInvoiceFile") = ff_GetInvoiceTemplate(gridIR.SelectedItem.Cells(4).Text, CType(gridIR.SelectedItem.FindControl("txtInvoiceNo"), TextBox).Text)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Throw passes the error on with its original stack trace, so the page sees the real
            ' failure.
            Throw
        End Try
    End Sub

#End Region

#Region "Names&Dates Tab"
    ''' <summary>
    ''' As a shared web method it can be called from client script. It runs without a page instance,
    ''' so it uses only its argument and shared helpers.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetNames(ByVal InvNum As String) As clsCollection_Names()
        Dim lst_Name As New List(Of clsCollection_Names)
        Dim lobj_Name As clsCollection_Names

        ' fill a dataTable
        Dim dt As DataTable = clsCollection_DataStore.GetDataTable(InvNum)

        ' transfer rows to clsName array
        Dim dr As DataRow
        ' Each row must have the TranType, TranDate, Invoice and Amount columns. A table with no
        ' rows gives an empty array.
        For Each dr In dt.Rows
            lobj_Name = New clsCollection_Names
            lobj_Name.TransType = dr("TranType").ToString
            ' Values pass through ToString before formatting. The date is shown in short form and
            ' the amount as currency with the configured number of decimal places.
            lobj_Name.TransDate = FormatDateTime(dr("TranDate").ToString, DateFormat.ShortDate)
            lobj_Name.TransInvNum = dr("Invoice").ToString
            lobj_Name.TransAmount = FormatCurrency(dr("Amount").ToString, gs_DecimalPlacesForAmounts)
            lst_Name.Add(lobj_Name)
        Next

        Dim lay_Name As clsCollection_Names() = lst_Name.ToArray()

        Return lay_Name
    End Function

    ''' <summary>
    ''' This builds a table with the same column names GetNames reads, but with no rows and untyped
    ''' columns. Binding it makes the payment history grid render only its structure.
    ''' </summary>
    Private Sub ldgrd()
        Dim dtTable As DataTable = New DataTable("Names")

        ' Add columns to the table.

        ' TranType column
        Dim TranTypeCol As DataColumn = New DataColumn("TranType")
        ' TranDate column
        Dim TranDateCol As DataColumn = New DataColumn("TranDate")
        ' TranInvNum column
        Dim TranInvNumCol As DataColumn = New DataColumn("Invoice")
        ' TranAmount column
        Dim TranAmountCol As DataColumn = New DataColumn("Amount")

        ' Add columns to the table.
        dtTable.Columns.AddRange(New DataColumn() {TranTypeCol, TranDateCol, TranInvNumCol, TranAmountCol})
        ' The table is created fresh on each call, so any rows bound to the grid earlier are
        ' replaced by an empty source.
        grdPaymentHistory.DataSource = dtTable
        grdPaymentHistory.DataBind()

    End Sub
#End Region

End Class
