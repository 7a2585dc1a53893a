' Turns the query string of a list request into a DataTable of rows for a drop-down or lookup
' list. The caller's session supplies the user, connection, data provider and record limit.
' ff_ParseRequest first checks that the session ID stored under "ID" still matches the current
' one, and ends the response if it does not. It then copies any query-string flags it finds into
' state that lives outside the method, so a flag that is not sent keeps whatever value it already
' had. Finally it refreshes the session's project-control setting, records the requested list
' codes in session, and maps those codes to a list key for ff_Build_ddTables, which builds the
' rows.
Imports System.Web
Imports System.Web.SessionState
Imports System.Data
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports Jayrock.Json

Partial Public Class ListHandler
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Returns the rows for the list chosen by the "txtBx" and "ReqObj" query values. Its side
    ''' effects matter as much as its result. It sets strVal to a label for the chosen list and
    ''' writes Session "TxtBox", "ViewBy" and "UseProjectCtrl", so code that reads those after the
    ''' call sees this request's values. The writes need read/write session access, which
    ''' IRequiresSessionState on the class provides.
    ''' </summary>
    Private Function ff_ParseRequest(ByVal context As HttpContext) As DataTable
        ' Under late binding a missing "ID" compares as empty text, so a session that never stored
        ' an ID fails this check just as an expired or replaced one does.
        If context.Session("ID") <> context.Session.SessionID Then
            Call gp_DisplaySessionTimeOutMessage()
            context.Response.Write(gs_SessionExpireMessage)
            ' Response.End stops the request by aborting the thread. None of the parsing or list
            ' building below runs, and the caller receives only the expiry message.
            context.Response.End()
        End If

        ' Each parameter is copied only when it is present. An absent one leaves its field
        ' untouched, so the field keeps the value it had before this call rather than being reset
        ' to a default.
        If context.Request.QueryString("frm") IsNot Nothing Then Reqfrm = context.Request.QueryString("frm")
        ' CBool accepts "True" or "False" in any letter case, and numeric text where "0" is False
        ' and any other number is True. Any other text throws InvalidCastException here, outside
        ' the Try below, so the exception reaches the caller instead of producing an empty table.
        If context.Request.QueryString("EmpMNGR") IsNot Nothing Then RUD_EmpMNGR = CBool(context.Request.QueryString("EmpMNGR"))
        If context.Request.QueryString("TERUDNUrTEs") IsNot Nothing Then TERUDNUrTEs = CBool(context.Request.QueryString("TERUDNUrTEs"))

        ' cEID and cPID are kept as raw text and passed as the last two arguments of every
        ' ff_Build_ddTables call. A non-empty cPID also triggers the project-control refresh
        ' further down.
        If context.Request.QueryString("cEID") IsNot Nothing Then curr_EmpID = context.Request.QueryString("cEID")
        If context.Request.QueryString("cPID") IsNot Nothing Then curr_ProjID = context.Request.QueryString("cPID")
        If context.Request.QueryString("status") IsNot Nothing Then status = CBool(context.Request.QueryString("status"))
        ' PC is the one flag where an empty value means True. "PC=" sets projectcontrol to True
        ' and "PC=false" sets it to False. Omitting PC leaves projectcontrol as it was.
        If context.Request.QueryString("PC") IsNot Nothing Then
            If context.Request.QueryString("PC") = "" Then
                projectcontrol = True
            Else
                projectcontrol = CBool(context.Request.QueryString("PC"))
            End If
        End If
        ' cSO is stored as text with no conversion or check, and this method does not read it
        ' again.
        If context.Request.QueryString("cSO") IsNot Nothing Then curr_SortOrder = context.Request.QueryString("cSO")

        If context.Request.QueryString("CRul") IsNot Nothing Then clientRule = CBool(context.Request.QueryString("CRul"))
        ' filtersON is the only flag parsed here that feeds the list building below. It is passed
        ' as the second argument of every ff_Build_ddTables call.
        If context.Request.QueryString("flts") IsNot Nothing Then filtersON = CBool(context.Request.QueryString("flts"))
        If context.Request.QueryString("reqtextbxName") IsNot Nothing Then reqtextbxName = context.Request.QueryString("reqtextbxName")

        ' CLPS, ClntID and the remaining flags follow the same copy-if-present rule. They are
        ' stored for later use and are not read again in this method.
        If context.Request.QueryString("CLPS") IsNot Nothing Then ClientProjects = CBool(context.Request.QueryString("CLPS"))
        If context.Request.QueryString("ClntID") IsNot Nothing Then ClntID = context.Request.QueryString("ClntID")
        If context.Request.QueryString("SkipEmployeeControl") IsNot Nothing Then SkipEmployeeControl = CBool(context.Request.QueryString("SkipEmployeeControl"))
        If context.Request.QueryString("MIProjStat") IsNot Nothing Then MIProjstatus = CBool(context.Request.QueryString("MIProjStat"))
        If context.Request.QueryString("ShowSupervisor") IsNot Nothing Then ShowSupervisor = CBool(context.Request.QueryString("ShowSupervisor"))
        If context.Request.QueryString("PConEcSecurity") IsNot Nothing Then PConEcSecurity = CBool(context.Request.QueryString("PConEcSecurity"))

        ' When the request names a project, the session flag is recomputed from
        ' gf_IsProjectControlON for that project, using the session's "cnGlobal" connection.
        ' Without a project, the value left by an earlier request stays in place.
        If curr_ProjID <> "" Then
            context.Session("UseProjectCtrl") = gf_IsProjectControlON(curr_ProjID, context.Session("cnGlobal"))
        End If
        ' Defaults the flag to True only when nothing usable is stored. The session object is
        ' converted to text for IsNullOrEmpty, so a stored False becomes "False" and is kept. Only
        ' Nothing or empty text is replaced.
        If String.IsNullOrEmpty(context.Session("UseProjectCtrl")) Then
            context.Session("UseProjectCtrl") = True
        End If

        ' Starts as an empty table. If no case matches, or if building throws into the Catch
        ' below, the caller gets this empty table rather than Nothing.
        Dim _Table As New DataTable
        Dim _ViewByCode As String = String.Empty
        Dim _TextBoxCode As String = String.Empty

        ' Both codes stay as empty text when their parameters are absent. They are compared
        ' against the case values below as they arrive, without trimming.
        If context.Request.QueryString("ReqObj") IsNot Nothing Then _ViewByCode = context.Request.QueryString("ReqObj")
        If context.Request.QueryString("txtBx") IsNot Nothing Then _TextBoxCode = context.Request.QueryString("txtBx")

        ' The session records this request's codes before any list is built, so they are stored
        ' even when building fails or no case matches.
        context.Session("TxtBox") = _TextBoxCode
        context.Session("ViewBy") = _ViewByCode

        Try
            ' txtBx picks the list and ReqObj refines the choice only for txtBx 1, 2 and 29. With
            ' late binding, text such as "7" is compared as a number against the numeric cases and
            ' selects Case 7. Each branch passes the same arguments apart from the list key:
            ' filtersON, the upper-cased session user ID, session "MaximumRecords", the
            ' upper-cased session data provider, the "cnGlobal" connection, curr_ProjID and
            ' curr_EmpID.
            Select Case _TextBoxCode
                ' For txtBx 1, ReqObj 0, 1 and 2 select the Employee, Project and Vendor lists.
                ' Any other ReqObj builds nothing, which leaves _Table empty and strVal at its
                ' previous value.
                Case 1
                    Select Case _ViewByCode
                        Case 0
                            _Table = ff_Build_ddTables("Employee", filtersON, UCase(context.Session("gs_UserID")), _
                                                       context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                                       curr_ProjID, curr_EmpID)
                            strVal = "Employee"
                        Case 1
                            _Table = ff_Build_ddTables("Project", filtersON, UCase(context.Session("gs_UserID")), _
                                                       context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                                       curr_ProjID, curr_EmpID)
                            strVal = "Project"
                        Case 2
                            _Table = ff_Build_ddTables("Vendor", filtersON, UCase(context.Session("gs_UserID")), _
                                                       context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                                       curr_ProjID, curr_EmpID)
                            strVal = "Vendor"

                    End Select
                ' For txtBx 2 the ReqObj mapping differs from txtBx 1. Example: txtBx=2&ReqObj=2
                ' builds "Project", while txtBx=1&ReqObj=2 builds "Vendor". ReqObj 1 here gives
                ' the EmpVen list.
                Case 2
                    Select Case _ViewByCode
                        ' ReqObj 0 and 2 share one branch, so both produce the same Project list
                        ' and the same "Project" label.
                        Case 0, 2
                            _Table = ff_Build_ddTables("Project", filtersON, UCase(context.Session("gs_UserID")), _
                                                       context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                                       curr_ProjID, curr_EmpID)

                            strVal = "Project"

                        Case 1
                            _Table = ff_Build_ddTables("EmpVen", filtersON, UCase(context.Session("gs_UserID")), _
                                                       context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                                       curr_ProjID, curr_EmpID)


                            strVal = "EmpVen"
                    End Select
                ' From this case on, each single list ignores ReqObj entirely. Only the list key
                ' passed to ff_Build_ddTables and the strVal label change from case to case.
                Case 3
                    _Table = ff_Build_ddTables("Activity", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)
                    strVal = "Activity"
                Case 4
                    _Table = ff_Build_ddTables("Expense", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)

                    strVal = "Expense"
                Case 5
                    _Table = ff_Build_ddTables("Client", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)


                    strVal = "Client"
                ' strVal is not always the same text as the list key. Here the key is "EG" but the
                ' label is "EmployeeGroup", and cases 7 through 10 likewise set labels that differ
                ' from their keys.
                Case 6
                    _Table = ff_Build_ddTables("EG", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)


                    strVal = "EmployeeGroup"
                Case 7
                    _Table = ff_Build_ddTables("AG", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)


                    strVal = "ActivityGroups"

                Case 8
                    _Table = ff_Build_ddTables("ExG", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)

                    strVal = "ExpenseGroups"
                Case 9
                    _Table = ff_Build_ddTables("PG", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)

                    strVal = "ProjectGroups"
                Case 10
                    _Table = ff_Build_ddTables("CG", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)
                    strVal = "ClientGroups"
                ' Uses implicit line continuation instead of the trailing underscores used
                ' elsewhere. The arguments and their order are the same as in the other cases.
                Case 11
                    _Table = ff_Build_ddTables("INVNUM", filtersON, UCase(context.Session("gs_UserID")),
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"),
                                               curr_ProjID, curr_EmpID)
                    strVal = "InvoiceNumbers"
                Case 12
                    _Table = ff_Build_ddTables("Client Contact", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)

                    strVal = "Client Contact"
                Case 13
                    _Table = ff_Build_ddTables("SFS", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)
                    strVal = "SFS"

                Case 14
                    _Table = ff_Build_ddTables("EFS", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)

                    strVal = "EFS"

                Case 15
                    _Table = ff_Build_ddTables("Budget", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)

                    strVal = "Budget"

                Case 16
                    _Table = ff_Build_ddTables("Estimate", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)

                    strVal = "Estimate"

                ' Builds the "PARENTPROJECT" list but sets the label "Project", the same label
                ' produced by the plain Project list. Code that reads strVal after the call
                ' therefore cannot tell these two apart.
                Case 17
                    _Table = ff_Build_ddTables("PARENTPROJECT", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)

                    strVal = "Project"
                Case 18
                    _Table = ff_Build_ddTables("WebUsers", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)

                    strVal = "WebUsers"
                Case 19
                    _Table = ff_Build_ddTables("POActExp", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)

                    strVal = "POActExp"

                Case 20
                    _Table = ff_Build_ddTables("PONumbers", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)

                    strVal = "PuchaseOrder"
                Case 21
                    _Table = ff_Build_ddTables("VBNumbers", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)

                    strVal = "VendorBills"

                Case 22
                    _Table = ff_Build_ddTables("Billing Schedule Project", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)

                    strVal = "Billing Schedule Project"

                ' Shares the "Activity" label with case 3 even though the list key is
                ' "ControlActivity". Cases 24 and 25 likewise set labels, "Expenses" and
                ' "Projects", that differ from their keys.
                Case 23
                    _Table = ff_Build_ddTables("ControlActivity", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)

                    strVal = "Activity"
                Case 24
                    _Table = ff_Build_ddTables("ControlExpenses", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)

                    strVal = "Expenses"
                Case 25
                    _Table = ff_Build_ddTables("ControlProjects", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)

                    strVal = "Projects"

                Case 26
                    _Table = ff_Build_ddTables("VG", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)

                    strVal = "VendorGroup"

                Case 27
                    _Table = ff_Build_ddTables("Employee Vendor Group", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)


                    strVal = "EmployeeVendorGroup"

                Case 28
                    _Table = ff_Build_ddTables("Assigned Employee", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)

                    strVal = "AssignedEmployee"

                ' txtBx 29 is the other case that depends on ReqObj. Codes 0 to 5 select the
                ' combined lists for employee, client, vendor, project, activity and expense
                ' together with their groups. A ReqObj outside 0 to 5 builds nothing.
                Case 29
                    Select Case _ViewByCode
                        Case 0
                            _Table = ff_Build_ddTables("Employee and Groups", filtersON, UCase(context.Session("gs_UserID")), _
                                                        context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                                        curr_ProjID, curr_EmpID)
                            strVal = "EmployeeAndGroups"
                        Case 1
                            _Table = ff_Build_ddTables("Client and Groups", filtersON, UCase(context.Session("gs_UserID")), _
                                                        context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                                        curr_ProjID, curr_EmpID)

                            strVal = "ClientAndGroups"
                        Case 2
                            _Table = ff_Build_ddTables("Vendor and Groups", filtersON, UCase(context.Session("gs_UserID")), _
                                                        context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                                        curr_ProjID, curr_EmpID)
                            strVal = "VendorAndGroups"
                        Case 3
                            _Table = ff_Build_ddTables("Project and Groups", filtersON, UCase(context.Session("gs_UserID")), _
                                                        context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                                        curr_ProjID, curr_EmpID)
                            strVal = "ProjectAndGroups"
                        Case 4
                            _Table = ff_Build_ddTables("Activity and Groups", filtersON, UCase(context.Session("gs_UserID")), _
                                                        context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                                        curr_ProjID, curr_EmpID)
                            strVal = "ActivityAndGroups"
                        Case 5
                            _Table = ff_Build_ddTables("Expense and Groups", filtersON, UCase(context.Session("gs_UserID")), _
                                                        context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                                        curr_ProjID, curr_EmpID)

                            strVal = "ExpenseAndGroups"
                    End Select
                ' Cases 30 to 34 return to the fixed pattern. Each one pairs a single key with a
                ' single label and does not consult ReqObj.
                Case 30

                    _Table = ff_Build_ddTables("REFNUM", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)
                    strVal = "ReferenceNumbers"

                Case 31
                    _Table = ff_Build_ddTables("Classifications", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)
                    strVal = "Classifications"

                Case 32
                    _Table = ff_Build_ddTables("TimeEntryEmployeeVendor", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)
                    strVal = "TimeEntryEmployeeVendor"
                Case 33
                    _Table = ff_Build_ddTables("TimeEntryActivity", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)
                    strVal = "TimeEntryActivity"

                Case 34
                    _Table = ff_Build_ddTables("SecurityProfiles", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)
                    strVal = "SecurityProfiles"
                ' In this branch ReqObj is not a code but the list key itself. It is passed
                ' unchanged to ff_Build_ddTables and copied into strVal, so the report list built
                ' depends entirely on the caller's text.
                Case "Reports"
                    _Table = ff_Build_ddTables(_ViewByCode, filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)
                    strVal = _ViewByCode
                ' The txtBx value, the list key and the label are all the same text, so nothing is
                ' translated between the request and ff_Build_ddTables.
                Case "TEELIncomeExpenseAccountID"
                    _Table = ff_Build_ddTables("TEELIncomeExpenseAccountID", filtersON, UCase(context.Session("gs_UserID")), _
                                               context.Session("MaximumRecords"), UCase(context.Session("gs_DataProvider")), context.Session("cnGlobal"), _
                                               curr_ProjID, curr_EmpID)
                    strVal = "TEELIncomeExpenseAccountID"

            End Select
        Catch ex As Exception

        End Try
        ' Returns whatever the matched branch built. With no match, or when building threw, this
        ' is the empty table created above, and strVal keeps the value it had before the call.
        Return _Table

    End Function

End Class
