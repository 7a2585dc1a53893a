Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports System.Web

' Report field names shown to the user (report viewer filters, report center field lists) and the
' data an invoice template is printed from.
Partial Public Module mdlReports

    ''' <summary>
    ''' The caption a user sees for a report field "{Table.Field}": its custom label when the
    ''' field has one, else pDefault, else the bare field name.
    ''' </summary>
    Public Function gf_GetReportFieldEasyName(ByVal pField As String, ByVal pDefault As String) As String
        Dim ls_Parts() As String = (pField & "").Trim("{"c, "}"c, " "c).Split("."c)
        Dim ls_Field As String = ls_Parts(ls_Parts.Length - 1)
        Dim ls_Table As String = If(ls_Parts.Length > 1, ls_Parts(0), "")
        Dim ls_Caption As String = gf_GetSingleCustomLabelSetting(ls_Table, ls_Field, "cFieldCaption", "")
        If ls_Caption <> "" Then Return ls_Caption
        If pDefault & "" <> "" Then Return pDefault
        Return ls_Field
    End Function

    ''' <summary>
    ''' The unpaid invoice rows named in an invoice selection formula
    ''' ({TransactionTable.TransactionInvNum} = '…', joined by "or") with their manual invoice lines, time entries and expenses.
    ''' </summary>
    Public Function gf_GetInvoiceData(ByVal pSelection As String) As DataSet
        Dim ds As New DataSet
        Dim cn As OleDbConnection = HttpContext.Current.Session("cnGlobal")
        For Each m As Match In Regex.Matches(pSelection & "", "\{TransactionTable\.TransactionInvNum\}\s*=\s*'((?:[^']|'')*)'")
            Dim ls_InvNum As String = m.Groups(1).Value.Replace("''", "'")
            fp_FillInvoiceTable(ds, "TransactionTable", "SELECT * FROM TransactionTable WHERE TransactionInvNum = ? AND PayID IS NULL", ls_InvNum, cn)
            fp_FillInvoiceTable(ds, "ManInvDetail", "SELECT ManInvDetail.* FROM ManInvDetail INNER JOIN TransactionTable ON ManInvDetail.TransactionID = TransactionTable.TransactionID WHERE TransactionTable.TransactionInvNum = ? AND TransactionTable.PayID IS NULL ORDER BY ManInvDetail.ManInvLineNum", ls_InvNum, cn)
            fp_FillInvoiceTable(ds, "TimeEntry", "SELECT TimeEntry.* FROM TimeEntry INNER JOIN TransactionTable ON TimeEntry.TransactionID = TransactionTable.TransactionID WHERE TransactionTable.TransactionInvNum = ? AND TransactionTable.PayID IS NULL", ls_InvNum, cn)
            fp_FillInvoiceTable(ds, "ExpenseLog", "SELECT ExpenseLog.* FROM ExpenseLog INNER JOIN TransactionTable ON ExpenseLog.TransactionID = TransactionTable.TransactionID WHERE TransactionTable.TransactionInvNum = ? AND TransactionTable.PayID IS NULL", ls_InvNum, cn)
        Next
        Return ds
    End Function

    Private Sub fp_FillInvoiceTable(ByVal ds As DataSet, ByVal pTable As String, ByVal pSQL As String, ByVal pValue As String, ByVal cn As OleDbConnection)
        Using cmd As New OleDbCommand(pSQL, cn)
            cmd.Parameters.AddWithValue("?", pValue)
            Using da As New OleDbDataAdapter(cmd)
                da.Fill(ds, pTable)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The report field "{Table.Field}" behind a filter label of the report center (the filter
    ''' lists of the page being served carry label and field), with its kind in pFieldType:
    ''' "Boolean" for yes/no columns, "Integer" for whole numbers, else "".
    ''' </summary>
    Public Function gf_GetReportFieldName(ByVal pLabel As String, ByRef pFieldType As String) As String
        Dim ls_Field As String = ""
        Dim lo_Page As System.Web.UI.Page = TryCast(HttpContext.Current.Handler, System.Web.UI.Page)
        For li As Integer = 1 To 8
            Dim lo_List = TryCast(If(lo_Page Is Nothing, Nothing, lo_Page.FindControl("cmbField" & li)), System.Web.UI.WebControls.DropDownList)
            If lo_List Is Nothing Then Continue For
            Dim lo_Item = lo_List.Items.FindByText((pLabel & "").Trim)
            If lo_Item IsNot Nothing AndAlso lo_Item.Value.StartsWith("{") Then ls_Field = lo_Item.Value.Split("^"c)(0) : Exit For
        Next
        pFieldType = ""
        Dim lo_Match As Match = Regex.Match(ls_Field, "^\{(\w+)\.(\w+)\}$")
        If lo_Match.Success Then
            Using cmd As New OleDbCommand("SELECT DATA_TYPE FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = ? AND COLUMN_NAME = ?", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                cmd.Parameters.AddWithValue("?", lo_Match.Groups(1).Value.ToLower)
                cmd.Parameters.AddWithValue("?", lo_Match.Groups(2).Value.ToLower)
                Select Case (cmd.ExecuteScalar() & "").ToLower
                    Case "smallint", "bit" : pFieldType = "Boolean"
                    Case "integer", "int", "bigint" : pFieldType = "Integer"
                End Select
            End Using
        End If
        Return ls_Field
    End Function

    ''' <summary>The list (ListHandler "Reports" ReqObj) that offers values for a filter label: the table of its report field.</summary>
    Public Function gf_GetReportFieldAjaxName(ByVal pLabel As String) As String
        Dim ls_Field As String = gf_GetReportFieldName(pLabel, "")
        If ls_Field = "" Then Return ""
        Return ls_Field.Trim("{"c, "}"c).Split("."c)(0)
    End Function

    ''' <summary>ORDER BY text for account lists: by account ID, or by account name when pByName.</summary>
    Public Function gf_SetAccountOrderBy(ByVal pByName As Boolean) As String
        Return If(pByName, "AccountList.AccountName", "AccountList.AccountID")
    End Function
End Module
