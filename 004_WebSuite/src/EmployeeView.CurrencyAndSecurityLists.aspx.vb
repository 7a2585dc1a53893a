' Fills the employee currency and security-template dropdowns from tables read through
' gf_GetDataTable2 on the session connection.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Employee_EmployeeView
    Inherits System.Web.UI.Page

    Private Sub fp_FillEmpCurrencyDD()
        Dim dt As DataTable = Nothing
        Dim sSql As String = ""
        ' The SQL provider joins strings with +, and every other provider falls back to the &
        ' form.
        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                sSql = "SELECT CurrencyID,Country + ' [ ' + CurrencySymbol  + ' ] ' AS Name from CurrencyMultiplier ORDER BY Country;"
            Case Else
                sSql = "SELECT CurrencyID,Country & "" [ ""  & CurrencySymbol & "" ] ""  AS Name from CurrencyMultiplier ORDER BY Country;"
        End Select
        dt = gf_GetDataTable2(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSql)
        With ddEmpCurrency
            .DataTextField = "Name"
            .DataValueField = "CurrencyID"
            .DataSource = dt
            .DataBind()
            ' The blank entry is inserted after DataBind so it stays at the top, ahead of the
            ' bound countries.
            .Items.Insert(0, New ListItem("", System.Guid.Empty.ToString))
        End With

        If Not ddEmpCurrency Is Nothing Then
            For Each li As ListItem In ddEmpCurrency.Items
                ' The Title attribute shows the full text as a tooltip when the list is too narrow
                ' to display it.
                li.Attributes.Add("Title", li.Text)
            Next
        End If
    End Sub
    Private Sub fp_FillEmpSecurity()
        Dim sSql As String = ""
        Dim dt As DataTable

        dt = Nothing
        ' DISTINCT gives one entry per setting name, leaving out 'Billing and AP'.
        sSql = "SELECT DISTINCT SettingName FROM EmpSecurityTemplate WHERE SettingName <>'Billing and AP';"
        dt = gf_GetDataTable2(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSql)
        With ddEmpSecurity
            .DataTextField = "SettingName"
            .DataValueField = "SettingName"
            .DataSource = Nothing
            .DataSource = dt
            .DataBind()
        End With

    End Sub
End Class
