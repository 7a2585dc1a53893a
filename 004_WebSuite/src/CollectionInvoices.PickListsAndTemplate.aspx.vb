' Supports a collections invoicing page by building pick-list tables, wiring the From and To list
' buttons, and choosing the report template for an invoice. ff_Build_ddTables builds one SQL
' statement for the chosen table, runs it, and caches the one-column "key |. name" result in
' Session("CollectionListTable"). fp_setListAttributes reads the selected "view by" text and gives
' both list images a script that opens the shared frmList.aspx popup with matching query values.
' ff_GetInvoiceTemplate works through a fixed order of database lookups and returns a report file
' path. Sort fields and filter lists live in Session, so they carry over from one call to the
' next.
#Region "Imports"
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpException
Imports WebSuite.clsCollInvs
Imports System.IO
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.Mail
Imports System.Text.RegularExpressions
#End Region

Partial Public Class CollectionInvoices
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Being Shared, this one value is common to every request and session in the application
    ''' domain.
    ''' </summary>
    Private Shared [var] As String

#Region "Variables Declaration"
    '/********* LAYOUT CONTROLS *********/

    '/************ functions ************/
#End Region

    ''' <summary>
    ''' Picks a query by pTableName, runs it through gf_GetDataTable with MaxRecords, stores the
    ''' table in Session("CollectionListTable") and returns it. Each row has one column, ID, holding
    ''' the key and the name joined by " |. ". The provider choice comes from
    ''' Session("gs_DataProvider"). An unknown table name returns Nothing and leaves the cached
    ''' session table as it was.
    ''' </summary>
    Private Function ff_Build_ddTables(ByVal pTableName As String, ByVal FiltersOn As Boolean, _
                                       ByVal pUserID As String, _
                                       ByVal MaxRecords As Integer, _
                                       ByVal pDataProvider As String, _
                                       ByRef CN As OleDbConnection) As DataTable

        Dim l_sSQL As String = String.Empty
        Dim l_dt As New DataTable
        Dim l_id As String

        Select Case pTableName
            Case "Client"
                ' Jet's ISNULL takes one argument, so it needs IIF, while the other provider uses
                ' the two-argument ISNULL(x,''). Either way a null company name becomes empty
                ' instead of making the whole join null: "C01" with no company gives "C01 |. ".
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    l_sSQL = "SELECT Client.ClientID + ' |. ' + IIF(ISNULL(ClientCompany),'',ClientCompany) AS ID FROM Client  "
                Else
                    l_sSQL = "SELECT Client.ClientID + ' |. ' + ISNULL(ClientCompany,'') AS ID FROM Client  "
                End If

                ' The employee restriction applies only when the skip flag is False, security is
                ' on, and the user is not SUPERVISOR in any letter case. The join keeps only
                ' clients that own at least one project tied to the user by ControlType 1 rows.
                ' DISTINCT stops a client with several such projects from appearing more than
                ' once.
                If Session("giCollection_SkipEmployeeControl") = False And _
                    Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    l_sSQL &= "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                    l_sSQL &= "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                    ' Doubling quotes keeps the user ID inside the SQL literal, so O'Neil is sent
                    ' as O''Neil.
                    l_sSQL += "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                    l_sSQL &= "ON Project.ProjectID = EC2.ControlID) EC "
                    l_sSQL &= "ON Client.ClientID = EC.ClientID "
                End If

                ' The CLIENT_FILTERS setting for pUserID is cached in Session and placed as-is
                ' inside IN( ). An empty setting adds no WHERE, so the full list is returned.
                If FiltersOn = True Then
                    'Now check if we need to add the user filters
                    Session("Collection_ClientFilterList") = gf_GetSettings(CN, "CLIENT_FILTERS", "", True, pUserID)
                    If Session("Collection_ClientFilterList") <> "" Then
                        l_sSQL += " WHERE (Client.ClientID IN(" & Session("Collection_ClientFilterList") & ")) "
                    End If
                End If

                ' An empty sort field falls back to ClientID and is saved, so later calls reuse
                ' it. The "Client." prefix ties the column to the Client table even when the join
                ' is added.
                If Session("Collection_ClientListSortField") = "" Then
                    Session("Collection_ClientListSortField") = "ClientID"
                End If

                l_sSQL += " ORDER BY Client." & Session("Collection_ClientListSortField") & ";"
                l_dt = gf_GetDataTable(CN, l_sSQL, 0, 10, MaxRecords, True)
                Session("CollectionListTable") = l_dt
                ff_Build_ddTables = l_dt

            ' Here ControlID is matched straight to ProjectID, so no DISTINCT subquery is needed.
            ' ProjectName is joined without null handling, unlike the client and group names.
            Case "Project"
                l_sSQL = "SELECT ProjectID + ' |. ' + ProjectName as ID FROM Project  "
                If Session("giCollection_SkipEmployeeControl") = False And _
                    Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    l_sSQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  "
                    l_sSQL += "ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                    l_sSQL += " ON Project.ProjectID = EC.ControlID "
                End If

                'Project Filter
                If FiltersOn = True Then
                    Session("Collection_ProjectFilterList") = gf_GetSettings(CN, "PROJ_FILTERS", "", True, pUserID)
                    l_id = Session("Collection_ProjectFilterList")
                    ' Only the project list drops a trailing comma, so "'P1','P2'," becomes
                    ' "'P1','P2'" before it goes inside IN( ). The trimmed value is written back
                    ' to Session.
                    If l_id.EndsWith(",") Then
                        l_id = l_id.Substring(0, l_id.Length - 1)
                    End If
                    Session("Collection_ProjectFilterList") = l_id
                    If Session("Collection_ProjectFilterList") <> "" Then
                        l_sSQL += " WHERE (ProjectID IN(" & Session("Collection_ProjectFilterList") & ")) "
                    End If
                End If

                'Order By
                If Session("Collection_ProjectListSortField") = "" Then
                    Session("Collection_ProjectListSortField") = "ProjectID"
                End If
                ' Unlike the client query, the sort column has no table prefix.
                l_sSQL += " ORDER BY " & Session("Collection_ProjectListSortField") & ";"

                l_dt = gf_GetDataTable(CN, l_sSQL, 0, 10, MaxRecords, True)
                Session("CollectionListTable") = l_dt

                ff_Build_ddTables = l_dt

            ' Both manager views share one employee list, and IsSub=0 leaves out rows flagged as
            ' subs.
            Case "Project Manager", "Client Manager"
                l_sSQL = "SELECT EmployeeID + ' |. ' + EmpFName + ' ' + EmpLName as ID FROM Employee "
                l_sSQL += "WHERE IsSub=0 "
                'Employee Filter
                If Session("gs_EmpFilter") <> "" Then l_sSQL += Session("gs_EmpFilter")
                If FiltersOn = True Then
                    Session("Collection_EmployeeFilterList") = gf_GetSettings(CN, "EMP_FILTERS", "", True, pUserID)
                    If Session("Collection_EmployeeFilterList") <> "" Then
                        l_sSQL += "AND (EmployeeID IN(" & Session("Collection_EmployeeFilterList") & ")) "
                    End If
                End If
                'Order By
                If Session("Collection_EmployeeListSortField") = "" Then
                    Session("Collection_EmployeeListSortField") = "EmployeeID"
                End If
                l_sSQL += "ORDER BY " & Session("Collection_EmployeeListSortField") & ";"
                l_dt = gf_GetDataTable(CN, l_sSQL, 0, 10, MaxRecords, True)
                Session("CollectionListTable") = l_dt
                ff_Build_ddTables = l_dt

            ' The group lists get no employee restriction and no user filter, only the null-safe
            ' name and a saved sort field that defaults to CGID.
            Case "Client Group"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    l_sSQL = "SELECT CGID + ' |. ' + IIF(ISNULL(CGName),'',CGName) AS ID FROM ClientGroup  "
                Else
                    l_sSQL = "SELECT CGID + ' |. ' + ISNULL(CGName,'') AS ID FROM ClientGroup  "
                End If
                If Session("Collection_CGListSortField") = "" Then
                    Session("Collection_CGListSortField") = "CGID"
                End If
                l_sSQL += "ORDER BY " & Session("Collection_CGListSortField") & ";"
                l_dt = gf_GetDataTable(CN, l_sSQL, 0, 10, MaxRecords, True)
                Session("CollectionListTable") = l_dt
                ff_Build_ddTables = l_dt

            ' Same shape as the client-group list, with the sort field defaulting to PGID.
            Case "Project Group"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    l_sSQL = "SELECT PGID + ' |. ' + IIF(ISNULL(PGName),'',PGName) AS ID FROM ProjectGroup  "
                Else
                    l_sSQL = "SELECT PGID + ' |. ' + ISNULL(PGName,'') AS ID FROM ProjectGroup  "
                End If
                If Session("Collection_PGListSortField") = "" Then
                    Session("Collection_PGListSortField") = "PGID"
                End If
                l_sSQL += "ORDER BY " & Session("Collection_PGListSortField") & ";"
                l_dt = gf_GetDataTable(CN, l_sSQL, 0, 10, MaxRecords, True)
                Session("CollectionListTable") = l_dt
                ff_Build_ddTables = l_dt
            Case Else
                ff_Build_ddTables = Nothing
        End Select

    End Function
    ''' <summary>
    ''' Matches the selected cmbViewBy text against the custom labels in Session, testing manager
    ''' and group labels as the base label plus a suffix. Both images then get an onclick that opens
    ''' frmList.aspx in the window named List_Form, and reqtextbxName tells the popup which box to
    ''' fill, txtFrom or txtTo. Text that matches no label leaves the images unchanged.
    ''' </summary>
    Private Sub fp_setListAttributes()
        ' l_bln is never set to True, so every list except the client list sends flts=False. A
        ' Boolean joined into a string becomes "False".
        Dim l_bln As Boolean = False
        Dim l_str As String = cmbViewBy.SelectedItem.Text
        If l_str = Session("Client_CustomLabel") Then
            ' Only the client list turns filters on and passes the employee-control skip flag,
            ' with txtBx=5.
            imgListFrom.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=5&ReqObj=0&reqtextbxName=txtFrom&flts=True&SkipEmployeeControl=" & Session("giCollection_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');")
            imgListTo.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=5&ReqObj=0&reqtextbxName=txtTo&flts=True&SkipEmployeeControl=" & Session("giCollection_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');")
        ElseIf l_str = Session("gs_Project_CusLabels_0") Then
            ' The project list passes two ViewState flags about managed projects and brings the
            ' popup to the front with Nwnd.focus().
            imgListFrom.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtFrom&flts=" & l_bln & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "&pAllowViewTEExpOfProjsIManage=" & ViewState("giViewTEndExpForProjsImanage") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            imgListTo.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtTo&flts=" & l_bln & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "&pAllowViewTEExpOfProjsIManage=" & ViewState("giViewTEndExpForProjsImanage") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        ElseIf l_str = Session("gs_Project_CusLabels_0") & " Manager" OrElse l_str = Session("Client_CustomLabel") & " Manager" Then
            ' Both manager views open the same employee popup (txtBx=1, CRul=True). The project
            ' list also uses txtBx=1 but with ReqObj=1.
            imgListFrom.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&CRul=True&reqtextbxName=txtFrom&flts=" & l_bln & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0')")
            imgListTo.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&CRul=True&reqtextbxName=txtTo&flts=" & l_bln & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0')")
        ElseIf l_str = Session("Client_CustomLabel") & " Group" Then
            ' Client groups use txtBx=10 and project groups below use txtBx=9. Otherwise their
            ' scripts match the manager ones.
            imgListFrom.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=10&ReqObj=0&CRul=True&reqtextbxName=txtFrom&flts=" & l_bln & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0')")
            imgListTo.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=10&ReqObj=0&CRul=True&reqtextbxName=txtTo&flts=" & l_bln & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0')")
        ElseIf l_str = Session("gs_Project_CusLabels_0") & " Group" Then
            imgListFrom.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=9&ReqObj=0&CRul=True&reqtextbxName=txtFrom&flts=" & l_bln & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0')")
            imgListTo.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=9&ReqObj=0&CRul=True&reqtextbxName=txtTo&flts=" & l_bln & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0')")
        End If
    End Sub

    ''' <summary>
    ''' Returns a report path, testing in this order: the joint-invoice flag, then the
    ''' manual-invoice flag, then the project's custom invoice file, then the contract type. Each
    ''' stage returns as soon as it finds a value, and any exception gives the hourly default, so
    ''' callers always get a non-empty path.
    ''' </summary>
    Private Function ff_GetInvoiceTemplate(ByVal pProjectID As String, ByVal pInvNum As String) As String
        Dim l_sSQl As String = ""
        Dim l_sTEType As String = ""

        Dim l_sDefRep As String = "Hourly Invoices\Hourly Invoice.rpc"
        l_sSQl = ""
        Dim la_Retsql As String = ""

        Dim l_sJoint As String = ""
        Dim l_sMan As String = ""
        Dim l_sCustom As String = ""

        Try
            ' Only unpaid transactions (PayID IS NULL) for this project and invoice number are
            ' checked. The flag counts as set only when the scalar text is exactly "-1".
            l_sSQl = "SELECT TransactionJointInv FROM TransactionTable WHERE (PayID IS NULL) AND (ProjectID = '" & Replace(pProjectID, "'", "''") & "') "
            l_sSQl = l_sSQl & "AND (TransactionInvNum = '" & Replace(pInvNum, "'", "''") & "');"
            l_sJoint = gf_ExecuteQueryScalar(l_sSQl, Session("cnGlobal"))
            If l_sJoint = "-1" Then
                l_sSQl = "SELECT ProjectJointInvFile FROM Project WHERE (ProjectJointInvType = 'Custom') AND "
                l_sSQl = l_sSQl & "(ProjectID = '" & Replace(pProjectID, "'", "''") & "');"

                la_Retsql = gf_ExecuteQueryScalar(l_sSQl, Session("cnGlobal"))
                ' An empty result, meaning no Custom joint type or no file, falls back to the
                ' stock joint template instead of moving on to the manual check.
                If la_Retsql <> "" Then
                    l_sDefRep = la_Retsql
                    Return l_sDefRep
                End If
                l_sDefRep = "Joint Invoices\Joint Invoice.rpc"
                Return l_sDefRep
            End If

            l_sSQl = "SELECT TransactionManInv FROM TransactionTable WHERE (PayID IS NULL) AND (ProjectID = '" & Replace(pProjectID, "'", "''") & "') "
            l_sSQl = l_sSQl & "AND (TransactionInvNum = '" & Replace(pInvNum, "'", "''") & "');"
            l_sMan = gf_ExecuteQueryScalar(l_sSQl, Session("cnGlobal"))
            ' Reached only when the joint flag is not "-1". It mirrors the joint stage, using the
            ' manual-invoice columns and stock file.
            If l_sMan = "-1" Then
                l_sSQl = "SELECT ProjectMIFile FROM Project WHERE (ProjectMIType = 'Custom') AND "
                l_sSQl = l_sSQl & "(ProjectID = '" & Replace(pProjectID, "'", "''") & "');"

                la_Retsql = gf_ExecuteQueryScalar(l_sSQl, Session("cnGlobal"))
                If la_Retsql <> "" Then
                    l_sDefRep = la_Retsql
                    Return l_sDefRep
                End If

                l_sDefRep = "Manual Invoices\Manual Invoice.rpc"
                Return l_sDefRep
            End If

            'get custom invoicing file
            l_sSQl = "SELECT ProjectInvoiceFile FROM Project WHERE (ProjectInvoiceType = 'Custom') AND "
            l_sSQl = l_sSQl & "(ProjectID = '" & Replace(pProjectID, "'", "''") & "');"

            l_sCustom = gf_ExecuteQueryScalar(l_sSQl, Session("cnGlobal"))
            ' A project whose invoice type is Custom uses its own file ahead of any contract-type
            ' mapping.
            If l_sCustom <> "" Then
                l_sDefRep = l_sCustom

                Return l_sDefRep
            End If

            l_sSQl = "SELECT ProjectConType FROM Project WHERE ProjectID = '" & Replace(pProjectID, "'", "''") & "';"
            l_sTEType = gf_ExecuteQueryScalar(l_sSQl, Session("cnGlobal"))

            ' A project with no contract type, or no matching row, goes straight to the plain
            ' hourly template.
            If l_sTEType = "" Then
                Return "Hourly Invoices\Hourly Invoice.rpc"
            End If

            ' ToUpper makes the match case-insensitive. Each type looks up a settings key, with
            ' the built-in path passed alongside it. For example, "Fixed" reads REPORTS_FIXEDINV
            ' and otherwise gets "Fixed Invoices\Fixed Invoice.rpc".
            Select Case l_sTEType.ToUpper
                Case "FIXED"
                    l_sDefRep = gf_GetSettings(Session("cnGlobal"), "REPORTS_FIXEDINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
                    Return l_sDefRep
                Case "HOURLY"
                    l_sDefRep = gf_GetSettings(Session("cnGlobal"), "REPORTS_HOURLYINV", "Hourly Invoices\Hourly Invoice.rpc", False, "")
                    Return l_sDefRep
                Case "HOURLY NOT TO EXCEED"
                    l_sDefRep = gf_GetSettings(Session("cnGlobal"), "REPORTS_HNTEINV", "Hourly Invoices\Hourly Invoice.rpc", False, "")
                    Return l_sDefRep
                Case "MARKETING"
                    l_sDefRep = gf_GetSettings(Session("cnGlobal"), "REPORTS_MARKETINGINV", "Hourly Invoices\Hourly Invoice.rpc", False, "")
                    Return l_sDefRep
                Case "OVERHEAD"
                    l_sDefRep = gf_GetSettings(Session("cnGlobal"), "REPORTS_OVERHEADINV", "Hourly Invoices\Hourly Invoice.rpc", False, "")
                    Return l_sDefRep
                ' Percentage has its own key but falls back to the fixed template, not the hourly
                ' one.
                Case "PERCENTAGE"
                    l_sDefRep = gf_GetSettings(Session("cnGlobal"), "REPORTS_PERCENTAGEINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
                    Return l_sDefRep
                ' All three recurring variants share the fixed-invoice setting key.
                Case "RECURRING", "RECURRING WITH CAP", "RECURRING + EXPENSE"
                    l_sDefRep = gf_GetSettings(Session("cnGlobal"), "REPORTS_FIXEDINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
                    Return l_sDefRep
                Case "RETAINER"
                    l_sDefRep = gf_GetSettings(Session("cnGlobal"), "REPORTS_RNTEINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
                    Return l_sDefRep
                ' Both cost-plus types share one key, whose fallback is the by-employee-title
                ' cost-plus report.
                Case "COST + FIXED FEE", "COST + PERCENTAGE"
                    l_sDefRep = gf_GetSettings(Session("cnGlobal"), "REPORTS_COSTPLUSINV", "Cost Plus Invoices\Cost Plus(by emp title).rpc", False, "")
                    Return l_sDefRep
            End Select

            'all else fails, use hourly
            Return "Hourly Invoices\Hourly Invoice(acc sum).rpc"
        Catch ex As Exception
            'some error occured
            Return "Hourly Invoices\Hourly Invoice.rpc"
        End Try
    End Function

End Class
