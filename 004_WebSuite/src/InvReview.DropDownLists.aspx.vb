' Builds the rows for the invoice review page's drop-down lists and stores the invoice-number list
' in session state. Each query runs on the shared OleDb connection kept in Session("cnGlobal").
' ff_GetDropDownDataTable picks an SQL text by key and returns a single column named ID, formatted
' as "code |. name". User filter lists and sort-field defaults are read from, and written back to,
' the session. When security applies, projects and clients are limited to those linked to the
' user. fp_FillInvoiceCombos puts the distinct draft or non-draft invoice numbers in the session
' for later binding.
Imports System.Data
Imports System.Data.OleDb

Partial Public Class InvReview
    Inherits System.Web.UI.Page

    Private Function ff_GetDropDownDataTable(ByVal tableName As String) As DataTable
        '^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^
        ' the purpose of this function is to create and fill a 
        ' datatable with a list of 
        ' where '^^^' golden transaction markers:
        ' ^^0:= InvReview Form_Load()
        '^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^

        '************************
        ' declare local variables
        '************************
        Dim sSQL As String = String.Empty
        ' The filter checkbox is read once, so every branch below sees the same setting for this
        ' call.
        Dim s_IsFilter As Boolean = chkFilters.Checked
        Dim cnTemp As OleDbConnection = Session("cnGlobal")
        Dim ls_UID As String = UCase(Session("gs_UserID"))
        Dim dt_Temp As DataTable
        Dim li_Temp As Integer

        Dim ls_temp As String

        '**********************************
        li_Temp = 0
        ' If tableName matches none of "PM", "PG", "Project", "Client" or "CG", no query runs and
        ' Nothing is returned.
        dt_Temp = Nothing

        '*****************
        ' Prime SQL string
        '*****************
        Select Case tableName
            Case "PM"
                '*******************************
                ' Create select statement for PM
                '*******************************
                sSQL = "SELECT EmployeeID + ' |. ' + EmpFName + ' ' + EmpLName as ID FROM Employee "
                sSQL += "WHERE IsSub=0 "
                ' The session employee filter is appended as it stands, so it must bring its own
                ' leading AND and trailing space for the statement to stay valid.
                If Session("gs_EmpFilter") <> "" Then
                    sSQL += Session("gs_EmpFilter")
                End If
                If s_IsFilter Then
                    ' add filter to sSQL
                    Session("fs_EmployeeFilterList") = gf_GetSettings(cnTemp, "EMP_FILTERS", "", True, ls_UID)

                    ' The saved list is also kept in the session and goes straight into IN(...),
                    ' so it must already be a comma-separated list of ID values.
                    If Session("fs_EmployeeFilterList") <> "" Then
                        sSQL += "AND (EmployeeID IN(" & Session("fs_EmployeeFilterList") & ")) "
                    End If

                End If
                ' An empty sort field falls back to EmployeeID, and the default is written back so
                ' later calls reuse it.
                If Session("IR_EmployeeListSortField") = "" Then
                    Session("IR_EmployeeListSortField") = "EmployeeID"
                End If
                sSQL += "ORDER BY " & Session("IR_EmployeeListSortField") & ";"
                dt_Temp = gf_GetDataTable(cnTemp, sSQL, 0, 10, li_Temp, True)
            Case "PG"
                '*******************************
                ' Create select statement for PG
                '*******************************
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ' Jet's ISNULL takes one argument, so IIF supplies the empty string; other
                    ' providers use two-argument ISNULL. Without this, + with a null name would
                    ' null the whole value: PGID "G1" with a null name gives "G1 |. " instead.
                    sSQL = "SELECT PGID + ' |. ' + IIF(ISNULL(PGName),'',PGName) AS ID FROM ProjectGroup  "
                Else
                    sSQL = "SELECT PGID + ' |. ' + ISNULL(PGName,'') AS ID FROM ProjectGroup  "
                End If
                dt_Temp = gf_GetDataTable(cnTemp, sSQL, 0, 10, li_Temp, True)
            Case "Project"
                '***********************************
                ' Create select statement for Project
                '***********************************
                sSQL = "SELECT ProjectID + ' |. ' + ProjectName as ID FROM Project  "
                ' The restriction is skipped when the skip flag is set, when security is off, or
                ' for the SUPERVISOR user. Otherwise only projects whose ID appears as a ControlID
                ' of type 1 for this user are kept. Quotes in the user ID are doubled to keep the
                ' literal intact.
                If Session("giIR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    sSQL += " INNER JOIN " & _
                            "(SELECT ControlID FROM EmployeeControl WHERE " & _
                            " ControlType = 1 AND " & _
                            "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                    sSQL += " ON Project.ProjectID = EC.ControlID "
                End If
                If s_IsFilter Then
                    ' add filter to sSQL
                    Session("fs_ProjectFilterList") = gf_GetSettings(cnTemp, "PROJ_FILTERS", "", True, ls_UID)
                    ls_temp = Session("fs_ProjectFilterList")
                    ' A trailing comma is dropped so the list is valid inside IN(...). For example
                    ' "'P1','P2'," becomes "'P1','P2'". The trimmed value replaces the session
                    ' copy.
                    If ls_temp.EndsWith(",") Then
                        ls_temp = ls_temp.Substring(0, ls_temp.Length - 1)
                    End If
                    Session("fs_ProjectFilterList") = ls_temp

                    If Session("fs_ProjectFilterList") <> "" Then
                        ' WHERE is safe to add here because the project query has no WHERE of its
                        ' own, with or without the join.
                        sSQL += " WHERE (ProjectID IN(" & Session("fs_ProjectFilterList") & ")) "
                    End If

                End If
                If Session("IR_ProjectListSortField") = "" Then
                    Session("IR_ProjectListSortField") = "ProjectID"
                End If
                sSQL += " ORDER BY " & Session("IR_ProjectListSortField") & ";"
                dt_Temp = gf_GetDataTable(cnTemp, sSQL, 0, 10, li_Temp, True)
            Case "Client"
                '**********************************
                ' Create select statement for Client
                '**********************************
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    sSQL = "SELECT Client.ClientID + ' |. ' + IIF(ISNULL(ClientCompany),'',ClientCompany) AS ID FROM Client  "
                Else
                    sSQL = "SELECT Client.ClientID + ' |. ' + ISNULL(ClientCompany,'') AS ID FROM Client  "
                End If
                ' Clients are limited through their projects. The inner query reduces the user's
                ' type 1 project controls to distinct client IDs, and that set is then joined to
                ' Client.
                If Session("giIR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    sSQL += "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                    sSQL += "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                    sSQL += "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                    sSQL += "ON Project.ProjectID = EC2.ControlID) EC "
                    sSQL += "ON Client.ClientID = EC.ClientID "
                End If
                If s_IsFilter Then
                    ' add filter to sSQL
                    Session("fs_ClientFilterList") = gf_GetSettings(cnTemp, "CLIENT_FILTERS", "", True, _
                        ls_UID)
                    If Session("fs_ClientFilterList") <> "" Then
                        ' As with projects, this is the first WHERE in the client query.
                        sSQL += " WHERE (Client.ClientID IN(" & Session("fs_ClientFilterList") & ")) "
                    End If

                End If
                If Session("IR_ClientListSortField") = "" Then
                    Session("IR_ClientListSortField") = "ClientID"
                End If
                ' The sort column is prefixed with Client because the joined set EC also exposes
                ' ClientID, and an unqualified name could be ambiguous.
                sSQL += " ORDER BY Client." & Session("IR_ClientListSortField") & ";"
                dt_Temp = gf_GetDataTable(cnTemp, sSQL, 0, 10, li_Temp, True)
            Case "CG"
                '*********************************
                ' Create select statement for Group
                '*********************************
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    sSQL = "SELECT CGID + ' |. ' + IIF(ISNULL(CGName),'',CGName) AS ID FROM ClientGroup  "
                Else
                    sSQL = "SELECT CGID + ' |. ' + ISNULL(CGName,'') AS ID FROM ClientGroup  "
                End If
                ' Project groups and client groups ignore the filter checkbox and security, and
                ' have no ORDER BY.
                dt_Temp = gf_GetDataTable(cnTemp, sSQL, 0, 10, li_Temp, True)

        End Select

        Return dt_Temp

    End Function

    ''' <summary>
    ''' Fills the session table used for the invoice number list: draft invoices when isDraft is
    ''' True, all others otherwise.
    ''' </summary>
    Private Sub fp_FillInvoiceCombos(ByVal isDraft As Boolean)
        ' ^^ID:0 function to fill dropdown lists related to invoices
        ' ^^S: InvReview.aspx.vb.txt 
        ' ^^M: InvReview Form_Load()
        '***********************************************************
        ' the purpose of this sub is to fill dropdown lists
        ' related to invoices.
        '***********************************************************

        '**************************
        ' declare local variables.
        '**************************
        Dim sSQL As String
        Dim cnTemp As OleDbConnection = Session("cnGlobal")

        '********************
        ' prepare a SQL Query
        '********************
        If isDraft Then

            ' DISTINCT gives one row per invoice number, and invoice number '0' is excluded. A
            ' draft flag of -1 is the stored true value.
            sSQL = " SELECT Distinct(TransactionInvNum) AS ID From TransactionTable " & _
                   "WHERE TransactionInvNum <> '0' AND isDraft = -1 " & _
                   "ORDER BY TransactionInvNum;"
        Else
            ' Rows whose draft flag is null are counted as non-draft together with those set to 0.
            sSQL = " SELECT Distinct(TransactionInvNum) AS ID From TransactionTable " & _
                   "WHERE TransactionInvNum <> '0'  AND ((IsDraft = 0) Or (IsDraft Is Null)) " & _
                   "ORDER BY TransactionInvNum;"
        End If

        '-----------------------------------------------------------------------------------
        ' execute Query, Put results in a data table, put datatable in session for datagrid
        '-----------------------------------------------------------------------------------
        Session("InvReviewInvoiceTableAJAX") = gf_GetDataTable(cnTemp, sSQL, 0, 10, Session("MaximumRecords"), True)
    End Sub

End Class
