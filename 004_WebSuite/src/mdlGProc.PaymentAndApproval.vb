Imports System.Data.OleDb

' Helpers of the payment and approval screens.
Partial Public Module mdlGProc

    ''' <summary>Security module numbers (SecurityTable.ModuleID) as the collection screen names them; the same numbers Invoice Review and Payments read.</summary>
    Public Enum SecurityModuleID
        TIME_EXPENSES = 4
        COLL_INVOICESANDPAY = 13
    End Enum

    ''' <summary>Module whose first flag is the collection screen's read right on invoice data.</summary>
    Public Enum FormSecurity_Invoices
        COLLECTION_INVDATA_ALLOWREAD = 13
    End Enum

    ''' <summary>Module whose first flag is the collection screen's read right on payments.</summary>
    Public Enum FormSecurity_Payments
        COLLECTION_PAYMENT_ALLOWREAD = 14
    End Enum

    ''' <summary>
    ''' The people an entry can be submitted to (the submit dialog's list): active employees, with
    ''' vendors when pShowVendors, narrowed by the user's employee filter when FiltersOn; column "ID"
    ''' in the "code |. last name |. first name" form.
    ''' </summary>
    Public Function ff_Build_ddTables(ByVal FiltersOn As Boolean, ByVal pUserID As String, ByVal MaxRecords As Integer, ByVal pDataProvider As String,
                                      ByRef CN As OleDbConnection, ByVal pProjectID As String, ByVal pEmployeeID As String, ByVal pShowVendors As Boolean) As DataTable
        Dim sql As String = "SELECT EmployeeID + ' |. ' + ISNULL(EmpLName,'') + ' |. ' + ISNULL(EmpFName,'') AS ID FROM Employee WHERE (Status = 'Active' OR Status IS NULL)"
        If Not pShowVendors Then sql &= " AND (IsSub = 0 OR IsSub IS NULL)"
        If FiltersOn Then
            Dim list As String = gf_GetSettings(CN, "EMP_FILTERS", "", True, pUserID)
            If list <> "" Then sql &= " AND EmployeeID IN (" & list & ")"
        End If
        Return gf_GetDataTable(CN, sql & " ORDER BY EmployeeID", 0, 0, MaxRecords, True)
    End Function

    ''' <summary>Message numbers (MessageTable.MessageAction) of the screens' reminders; the reviewer's is the number its project-center twin passes.</summary>
    Public Enum MessageEnum
        UserReminder = 9
    End Enum

    ''' <summary>
    ''' The values of a report's discrete parameter {?PARAMn} when a view by a group is printed: the
    ''' members (project IDs of project groups, else employee IDs of employee/vendor groups) of the
    ''' groups from pFrom to pTo, as table "PARAMn" (column "ID") added to pData.
    ''' </summary>
    Public Sub gp_MakeGroupDiscreteDataTable(ByVal pViewBy As String, ByVal pMode As String, ByVal pParamNo As Integer, ByRef pData As DataSet,
                                             ByVal pFrom As String, ByVal pTo As String, ByVal pOther As String)
        Dim sql As String = "SELECT DISTINCT EmployeeID AS ID FROM EmployeeGroupDetail WHERE EGID BETWEEN ? AND ?"
        If pViewBy.StartsWith(HttpContext.Current.Session("gs_Project_CusLabels_0") & "") Then
            sql = "SELECT DISTINCT ProjectID AS ID FROM ProjectGroupDetail WHERE PGID BETWEEN ? AND ?"
        End If
        Dim table As New DataTable("PARAM" & pParamNo)
        Using adp As New OleDbDataAdapter(sql, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            adp.SelectCommand.Parameters.AddWithValue("@From", pFrom & "")
            adp.SelectCommand.Parameters.AddWithValue("@To", pTo & "")
            adp.Fill(table)
        End Using
        pData.Tables.Add(table)
    End Sub

    ''' <summary>
    ''' Prints a report as gp_PrintReportNET does; "EMAIL" sends it instead: pMessage holds the
    ''' address, copy address, subject and text, tab-separated. Returns "" when done, else why not.
    ''' </summary>
    Public Function gp_PrintReport(ByVal pDestination As String, ByVal pReportPath As String, ByVal pSelectionFormula As String, ByVal pCount As Object,
                                   ByVal pNames As Object, ByVal pValues As Object, Optional ByVal pMessage As String = "", Optional ByVal pUseDefault As Object = False,
                                   Optional ByVal pPrinterName As Object = "", Optional ByVal pLandscape As Object = False, Optional ByVal pData As Object = Nothing,
                                   Optional ByVal pFooter As Object = "", Optional ByVal pSummarize As Object = False, Optional ByVal pDefault As Object = "",
                                   Optional ByVal pOther As Object = "", Optional ByVal pParameters As Object = "") As String
        If (pDestination & "").ToUpper <> "EMAIL" Then
            Return gp_PrintReportNET(pDestination, pReportPath, pSelectionFormula, pCount, pNames, pValues, pMessage, pUseDefault, pPrinterName, pLandscape, pData, pFooter, pSummarize, pDefault)
        End If
        Dim parts() As String = (pMessage & Chr(9) & Chr(9) & Chr(9)).Split(Chr(9))
        Dim from As String = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "smtpOutGoingEmailAdd", "", False, "")
        Dim status As String = gf_SendEmail(parts(0).Trim, parts(1).Trim, from, parts(2).Trim, parts(3).Trim)
        Return If(status = "Mail Sent Successfully.", "", status)
    End Function
End Module
