' Builds the billing-review list: one procedure runs aggregate queries into a single DataSet, then
' walks the project rows and fills the page's parallel fs_ arrays with one slot per billable
' project. The queries are scoped by the caller's filter, the date boxes, the session's review
' GUID and, unless security is bypassed, the current user's EmployeeControl rows. Each slot
' gathers time, expense, vendor, billing-history and retainer figures from the helper tables. It
' is then adjusted for auto-applied retainers, recurring contracts, billing schedules from the
' fs_BillSched arrays, main taxes, fixed fee and retainage. Slots under the minimum bill amount
' are blanked and reused; the rest go to fp_AddData.
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Data
Imports System.Data.OleDb
Imports DateManager
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Globalization
Imports System.Web.Configuration

Partial Public Class br
    Inherits System.Web.UI.Page

#Region "BR Modularization"

    ''' <summary>
    ''' strFilter is a SQL condition on Project, TimeEntry or ExpenseLog columns. It is spliced
    ''' unchanged into the five queries for PTE, PEL, VTE, VEL and PTran: after an AND in the first
    ''' four, and alone in parentheses in PTran. It must therefore be a complete, non-empty
    ''' condition that makes sense in each of those FROM clauses. The retainer, payment and
    ''' client-pool queries ignore it and cover all projects the user may see.
    ''' </summary>
    Private Sub fp_RetrieveBills(ByVal strFilter As String)

        ' dsNew2 collects nine named tables: PTE, PEL, VTE, VEL, PTran, Pay, Transac, Transac2 and
        ' ClientRetPaid. The per-project loop looks rows up in them by ProjectID or ClientID. The
        ' DataSet lives only for this call and is disposed in Finally.
        Dim dsNew2 As DataSet = New DataSet()
        ' One adapter and one command serve every Fill in this method. After the first Fill only
        ' SelectCommand.CommandText is replaced, so each query reuses the same connection and
        ' command object.
        Dim daNew2 As New OleDbDataAdapter()
        ' Pattern used by the non-SQL queries, where FORMAT() rounds each row's amount. It is read
        ' from the session's number format with commas turned into periods before being embedded
        ' in the SQL text.
        Dim NumFmtGP As String = CType(Session("NumberFormat"), String).Replace(",", ".")
        Dim cmdTmp2 As OleDbCommand = New OleDbCommand

        Try

            Dim drBill2() As DataRow
            ' True once the current PTran row has claimed a slot in the fs_ arrays. Later sections
            ' read it to decide whether to reuse intVCount or advance it, so that one project
            ' never takes two slots.
            Dim NewProject2 As Boolean
            ' Scratch values for the billing-schedule redistribution. Extra1 is the pre-tax-split
            ' amount and Extra2 the service tax-to-service ratio.
            Dim Extra1, Extra2 As Double
            Dim i2 As Short
            Dim j2 As Integer
            ' Holds the PTran row count. It becomes the upper bound for every ReDim, so the arrays
            ' can hold as many slots as there are candidate projects.
            Dim Rows2 As Long
            Dim tmpDateFrom, tmpDateTo, strCommand2 As String
            '-----------------************************************************************-------------------
            fi_Rows = 0
            ' The review table and fi_Rows are reset so that a repeated call starts from empty.
            ' Qualifying projects are added back one at a time through fp_AddData at the end of
            ' the loop.
            f_dtBillingReview.Clear()
            '-----------------************************************************************-------------------
            tmpDateFrom = MakeUSDATE(txtDateFrom.Text, False)
            ' Both dates pass through MakeUSDATE and are embedded as literals. The SQL provider
            ' gets them quoted with single quotes; other providers get them wrapped in #, the
            ' Jet/Access date-literal form. BETWEEN includes both ends, so entries dated on either
            ' bound count.
            tmpDateTo = MakeUSDATE(txtDateTo.Text, False)
            With cmdTmp2
                .CommandType = CommandType.Text
                ' All queries here and in the scalar helpers run on the session's shared
                ' OleDbConnection rather than a connection of their own.
                .Connection = CType(Session("cnGlobal"), OleDbConnection)
            End With

            '-----------------------------------------------------------------------------------------------
            '                           Build Query to retrieve service line info
            '-----------------------------------------------------------------------------------------------
            strCommand2 = "SELECT TimeEntry.ProjectID, Sum(TimeEntry.TEHours) AS Hrs, "
            ' Each time entry's net amount is WUD × hours × bill rate; the gross amount multiplies
            ' that by 1 + (tax1 + tax2 + tax3) / 100. Example: WUD 1, 10 hours, rate 100 and taxes
            ' 5, 0, 0 give AmtBillable 1050 and ServiceAmt 1000. On SQL each row is cast to
            ' DECIMAL(14,4) and rounded to 2 places before summing. Other providers round each row
            ' through FORMAT with the session pattern. Either way, totals are sums of
            ' already-rounded rows.
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strCommand2 = strCommand2 + "SUM(ROUND(CAST((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*(1+(((TimeEntry.tetax1)+ "
                    strCommand2 = strCommand2 + "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)) AS DECIMAL(14,4))," & 2 & ")) AS AmtBillable, "
                    '06/09/2016 For Extra Amount when Do not bill Extra work is checked in time and expense grid
                    strCommand2 = strCommand2 + "SUM(ROUND(CAST(-1*(TimeEntry.TEXtraWork) * (TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate AS DECIMAL(14,4))," & 2 & ")) AS ExtraAmount, "
                    ' The flags are stored as -1 for set, as the =-1 tests in these queries
                    ' assume. So -1 × TEXtraWork is 1 for extra-work entries and 0 for the rest.
                    ' ExtraAmount then sums only the flagged entries' net amount, and
                    ' ExtraTaxAmount only their tax. Example: a flagged entry worth 1000 net at 5%
                    ' adds 1000 and 50; an unflagged one adds nothing to either.
                    strCommand2 = strCommand2 + "SUM(ROUND(CAST(-1*(TimeEntry.TEXtraWork) *(TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
                    strCommand2 = strCommand2 + "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)) AS DECIMAL(14,4))," & 2 & ")) AS ExtraTaxAmount , "
                    ' ClientID goes through MAX only because the query groups by ProjectID, and
                    ' every row in a group shares the same Project row. AvgofWUD averages the
                    ' entries' WUD multipliers for the project.
                    strCommand2 = strCommand2 + "MAX(Project.ClientID) AS ClientID, SUM(ROUND(CAST((TimeEntry.WUD)*TimeEntry.TEHours*"
                    strCommand2 = strCommand2 + "TimeEntry.TEBillRate AS DECIMAL(14,4))," & 2 & ")) AS ServiceAmt, Avg(TimeEntry.WUD) AS AvgofWUD "
                Case Else
                    ' The non-SQL branch produces the same column names as the SQL branch, so the
                    ' loop reads PTE identically for either provider.
                    strCommand2 = strCommand2 + "SUM(FORMAT((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*(1+(((TimeEntry.tetax1)+ "
                    strCommand2 = strCommand2 + "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)),'" + NumFmtGP + "')) AS AmtBillable, "
                    '06/09/2016 For Extra Amount when Do not bill Extra work is checked in time and expense grid
                    strCommand2 = strCommand2 + "SUM(FORMAT(-1 * (TimeEntry.TEXtraWork) * (TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate,'" + NumFmtGP + "')) AS ExtraAmount, "
                    strCommand2 = strCommand2 + "SUM(FORMAT(-1 * (TimeEntry.TEXtraWork) * (TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
                    strCommand2 = strCommand2 + "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)),'" + NumFmtGP + "')) AS ExtraTaxAmount, "
                    strCommand2 = strCommand2 + "MAX(Project.ClientID) AS ClientID, SUM(FORMAT((TimeEntry.WUD)*TimeEntry.TEHours*"
                    strCommand2 = strCommand2 + "TimeEntry.TEBillRate,'" + NumFmtGP + "')) AS ServiceAmt, Avg(TimeEntry.WUD) AS AvgofWUD "
            End Select
            ' Row-level security applies unless the session skips employee control, security is
            ' off, or the user is SUPERVISOR. When it applies, the FROM joins EmployeeControl on
            ' ControlID = ProjectID, and a later clause keeps only ControlType 1 rows for the
            ' current user. The same three-part test is repeated before every query. It must stay
            ' identical in each place, or one table would hold projects the others lack.
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strCommand2 += " FROM EmployeeControl INNER JOIN (Project INNER JOIN TimeEntry ON Project.ProjectID = TimeEntry.ProjectID )"
                strCommand2 += " ON EmployeeControl.ControlID =Project.ProjectID  "
            Else
                strCommand2 += " FROM Project INNER JOIN TimeEntry ON Project.ProjectID = TimeEntry.ProjectID "
            End If
            ' Time counts toward the bill only if it is locked to this review. That means
            ' TEBillStatus 'L', BRID equal to the session review GUID, TEBill -1, a date in range,
            ' a match on strFilter and TEPosted -1. The WHERE group opened here is closed after
            ' the TEPosted test.
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strCommand2 = strCommand2 + "WHERE (((TimeEntry.TEBillStatus)='L') AND "
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            strCommand2 = strCommand2 + " ((TimeEntry.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}})  AND ((TimeEntry.TEBill)=-1) AND "
                        Case Else
                            strCommand2 = strCommand2 + " ((TimeEntry.BRID)= '{" & Session("BR_SessionGUID").ToString & "}')  AND ((TimeEntry.TEBill)=-1) AND "
                    End Select
                Case Else
                    strCommand2 = strCommand2 + "WHERE (((TimeEntry.TEBillStatus)='L') AND "
                    ' For the JET provider the GUID is compared as a Jet GUID literal, {guid
                    ' {...}}. Every other provider compares it as a braced, quoted string.
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            strCommand2 = strCommand2 + " ((TimeEntry.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}})  AND ((TimeEntry.TEBill)=-1) AND "
                        Case Else
                            strCommand2 = strCommand2 + " ((TimeEntry.BRID)= '{" & Session("BR_SessionGUID").ToString & "}')  AND ((TimeEntry.TEBill)=-1) AND "
                    End Select
            End Select
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strCommand2 += "((TimeEntry.TEDate) Between '" & tmpDateFrom & "' And '" & tmpDateTo & "') AND "
                Case Else
                    strCommand2 += "((TimeEntry.TEDate) Between #" & tmpDateFrom & "# And #" & tmpDateTo & "#) AND "
            End Select

            ' strFilter sits between two ANDs and inside the parenthesised WHERE group. The group
            ' is closed right after the TEPosted test that follows.
            strCommand2 = strCommand2 + strFilter
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strCommand2 = strCommand2 + " AND ((TimeEntry.TEPosted)=-1)) "
                Case Else
                    strCommand2 = strCommand2 + " AND ((TimeEntry.TEPosted)=-1)) "
            End Select
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ' The user restriction comes after the closed WHERE group, so it is ANDed with all
                ' the locking conditions.
                strCommand2 += " AND (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & Session("gs_UserID") & "')"
            End If
            ' Grouping by ProjectID gives at most one PTE row per project. That is why the loop
            ' reads only drBill2(0) from each lookup.
            strCommand2 += " GROUP BY TimeEntry.ProjectID "
            strCommand2 = strCommand2 + " ORDER BY TimeEntry.ProjectID; "
            '----------------Create Service Lines Table----------
            If Not dsNew2.Tables("PTE") Is Nothing Then dsNew2.Tables("PTE").Clear()
            ' The first Fill uses cmdTmp2 directly. Every later Fill changes the text through
            ' daNew2.SelectCommand, which is this same command object.
            cmdTmp2.CommandText = strCommand2
            With daNew2
                .SelectCommand = cmdTmp2
                .Fill(dsNew2, "PTE")
            End With

            'Code added to calculate number of unapproved records in TimeEntry and ExpenseLog
            Dim strCommandCount As String
            ' Counts time and expense rows in the date range and current view that are still
            ' unposted (posted flag null or 0). The counts go into fs_UnApprovedTE and
            ' fs_UnApprovedEL. This block has its own Try, so a failed count does not stop the
            ' bill retrieval. Each field is blanked before its query, so a failure leaves it empty
            ' rather than holding an earlier count.
            Try
                If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    ' With row-level security, the restriction here is a derived table EC of the
                    ' user's ControlType 1 project IDs, inner-joined to TimeEntry. Project is LEFT
                    ' joined only to reach EmployeeID and ClientID for the manager and client
                    ' views.
                    strCommandCount = " SELECT COUNT(*) FROM (TimeEntry  "
                    strCommandCount += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                    strCommandCount += " ON TimeEntry.ProjectID = EC.ControlID) "
                    strCommandCount += "LEFT JOIN Project ON TimeEntry.ProjectID = Project.ProjectID "
                    strCommandCount += "WHERE "
                Else
                    strCommandCount = "SELECT COUNT(*) FROM TimeEntry "
                    strCommandCount += "LEFT JOIN Project On TimeEntry.ProjectID = Project.ProjectID "
                    strCommandCount += "WHERE "
                End If

                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        strCommandCount = strCommandCount + "((TimeEntry.TEDate) Between '" & tmpDateFrom & "' And '" & tmpDateTo & "') "
                    Case Else
                        strCommandCount = strCommandCount + "((TimeEntry.TEDate) Between #" & tmpDateFrom & "# And #" & tmpDateTo & "#) "
                End Select

                ' The view is picked by matching cmbViewBy's text against the session's custom
                ' labels. The project label filters by project ID range, the same label plus "
                ' Manager" by project manager, and the client label by client ID. Single quotes
                ' typed in the From/To boxes are doubled so the IDs stay inside their string
                ' literals. If no label matches, no ID range is added and the count covers every
                ' visible project.
                Select Case cmbViewBy.Text
                    Case Session("gs_Project_CusLabels_0")
                        strCommandCount &= "AND (TimeEntry.ProjectID Between '" & txtIDFrom.Text.Replace("'", "''") & "' And '" & txtIDTo.Text.Replace("'", "''") & "') "
                    Case Session("gs_Project_CusLabels_0") & " Manager"
                        strCommandCount &= "AND (Project.EmployeeID Between '" & txtIDFrom.Text.Replace("'", "''") & "' And '" & txtIDTo.Text.Replace("'", "''") & "') "
                    Case Session("Client_CustomLabel")
                        strCommandCount &= "AND (Project.ClientID Between '" & txtIDFrom.Text.Replace("'", "''") & "' And '" & txtIDTo.Text.Replace("'", "''") & "') "
                End Select

                ' Unposted is the opposite of the TEPosted = -1 test the bill queries use, so
                ' these counts are the rows the review leaves out.
                strCommandCount += "AND (TimeEntry.TEPosted IS NULL OR TimeEntry.TEPosted = 0);"
                fs_UnApprovedTE = ""
                fs_UnApprovedTE = gf_ExecuteQueryScalar(strCommandCount, CType(Session("cnGlobal"), OleDbConnection))

                If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    ' The expense count has the same shape as the time count, with ExpenseLog,
                    ' ELDate and ELPosted in place of the TimeEntry columns.
                    strCommandCount = " SELECT COUNT(*) FROM (ExpenseLog  "
                    strCommandCount += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                    strCommandCount += " ON ExpenseLog.ProjectID = EC.ControlID) "
                    strCommandCount += "LEFT JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID "
                    strCommandCount += "WHERE "
                Else
                    strCommandCount = "SELECT COUNT(*) FROM ExpenseLog "
                    strCommandCount += "LEFT JOIN Project On ExpenseLog.ProjectID = Project.ProjectID "
                    strCommandCount += "WHERE "
                End If

                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        strCommandCount = strCommandCount + "((ExpenseLog.ELDate) Between '" & tmpDateFrom & "' And '" & tmpDateTo & "') "
                    Case Else
                        strCommandCount = strCommandCount + "((ExpenseLog.ELDate) Between #" & tmpDateFrom & "# And #" & tmpDateTo & "#) "
                End Select

                Select Case cmbViewBy.Text
                    Case Session("gs_Project_CusLabels_0")
                        strCommandCount &= "AND (ExpenseLog.ProjectID Between '" & txtIDFrom.Text.Replace("'", "''") & "' And '" & txtIDTo.Text.Replace("'", "''") & "') "
                    Case Session("gs_Project_CusLabels_0") & " Manager"
                        strCommandCount &= "AND (Project.EmployeeID Between '" & txtIDFrom.Text.Replace("'", "''") & "' And '" & txtIDTo.Text.Replace("'", "''") & "') "
                    Case Session("Client_CustomLabel")
                        strCommandCount &= "AND (Project.ClientID Between '" & txtIDFrom.Text.Replace("'", "''") & "' And '" & txtIDTo.Text.Replace("'", "''") & "') "
                End Select

                strCommandCount += "AND (ExpenseLog.ELPosted IS NULL OR ExpenseLog.ELPosted = 0);"
                fs_UnApprovedEL = ""
                fs_UnApprovedEL = gf_ExecuteQueryScalar(strCommandCount, CType(Session("cnGlobal"), OleDbConnection))
            Catch ex As Exception

            End Try

            '-----------------------------------------------------------------------------------------------
            '                           Build Query to retrieve Project Expense
            '-----------------------------------------------------------------------------------------------
            strCommand2 = "SELECT ExpenseLog.ProjectID, SUM(ExpenseLog.ELChgAmt) AS Exp, "
            ' ELChgAmt is the tax-inclusive charge. ExpAmt backs the tax out of each row as charge
            ' / (1 + (tax1 + tax2 + tax3) / 100), rounded to gs_DecimalPlacesForAmounts. Example:
            ' a 105 charge at 5% gives ExpAmt 100, and the loop later derives the expense tax 5 as
            ' Exp − ExpAmt. The ExtraExp columns use the ELXtra flag the same way the time query
            ' uses TEXtraWork.
            strCommand2 = strCommand2 & "MAX(Project.ClientID) AS ClientID, "
            strCommand2 = strCommand2 & "Sum(Round(ExpenseLog.ElchgAmt / (1 + ((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100))," & mdlGProc.gs_DecimalPlacesForAmounts & ")) as ExpAmt, "
            strCommand2 = strCommand2 + "Sum(Round( -1 * ExpenseLog.ELXtra * ExpenseLog.ElchgAmt / (1+((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100))," & mdlGProc.gs_DecimalPlacesForAmounts & ")) as ExtraExpAmount, "
            strCommand2 = strCommand2 + "Sum(Round(( -1 * ExpenseLog.ELXtra * ExpenseLog.ElchgAmt / (1+((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100)))*((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100)," & mdlGProc.gs_DecimalPlacesForAmounts & ")) as ExtraExpTaxAmount "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strCommand2 += " FROM EmployeeControl INNER JOIN (Project INNER JOIN ExpenseLog ON Project.ProjectID = ExpenseLog.ProjectID ) "
                strCommand2 += " ON  EmployeeControl.ControlID =Project.ProjectID "
            Else
                strCommand2 += " FROM Project INNER JOIN ExpenseLog ON Project.ProjectID = ExpenseLog.ProjectID "
            End If
            ' Expenses count only when ELBilled is 'L', BRID matches the review GUID, ELPosted and
            ' ELBillable are -1, ELDate is in range and strFilter holds.
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strCommand2 = strCommand2 + "WHERE (((ExpenseLog.ELBilled)='L') AND "
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            strCommand2 = strCommand2 + " ((ExpenseLog.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}}) AND ((ExpenseLog.ELPosted)= -1) AND "
                        Case Else
                            strCommand2 = strCommand2 + " ((ExpenseLog.BRID)= '{" & Session("BR_SessionGUID").ToString & "}') AND ((ExpenseLog.ELPosted)= -1) AND "
                    End Select
                Case Else
                    strCommand2 = strCommand2 + "WHERE (((ExpenseLog.ELBilled)='L') AND "
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            strCommand2 = strCommand2 + " ((ExpenseLog.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}}) AND ((ExpenseLog.ELPosted)= -1) AND "
                        Case Else
                            strCommand2 = strCommand2 + " ((ExpenseLog.BRID)= '{" & Session("BR_SessionGUID").ToString & "}') AND ((ExpenseLog.ELPosted)= -1) AND "
                    End Select
            End Select
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strCommand2 = strCommand2 + "((ExpenseLog.ELBillable)= -1) AND "
                Case Else
                    strCommand2 = strCommand2 + "((ExpenseLog.ELBillable)= -1) AND "
            End Select
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strCommand2 = strCommand2 & "((ExpenseLog.ELDate) Between '" & tmpDateFrom & "' And '" & tmpDateTo & "') AND "
                Case Else
                    strCommand2 = strCommand2 & "((ExpenseLog.ELDate) Between #" & tmpDateFrom & "# And #" & tmpDateTo & "#) AND "
            End Select
            ' Here the WHERE group closes right after strFilter, because ELBillable and the date
            ' test come before it rather than after.
            strCommand2 = strCommand2 & strFilter & ") "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strCommand2 += " AND (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & Session("gs_UserID") & "')"
            End If
            strCommand2 += " GROUP BY ExpenseLog.ProjectID "
            strCommand2 += " ORDER BY ExpenseLog.ProjectID; "
            '----------------Create Expense Table----------
            If Not dsNew2.Tables("PEL") Is Nothing Then dsNew2.Tables("PEL").Clear()
            ' Same adapter and command, new text; the results fill PEL.
            With daNew2
                .SelectCommand.CommandText = strCommand2
                .Fill(dsNew2, "PEL")
            End With

            '-----------------------------------------------------------------------------------------------
            '               Build Query to retrieve vendor service line info
            '-----------------------------------------------------------------------------------------------
            strCommand2 = "SELECT TimeEntry.ProjectID, "
            ' The vendor service query computes the same amounts as PTE. It is limited to entries
            ' by employees whose IsSub is -1, so the Ven columns are that part of each project's
            ' billable time.
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strCommand2 = strCommand2 + "SUM(ROUND(CAST((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*(1+(((TimeEntry.tetax1)+ "
                    strCommand2 = strCommand2 + "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)) AS DECIMAL(14,4))," & 2 & ")) AS VenAmtBillable, "
                    '06/09/2016 For Extra Amount when Do not bill Extra work is checked in time and expense grid
                    strCommand2 = strCommand2 + "SUM(ROUND(CAST(-1 * (TimeEntry.TEXtraWork) * (TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate AS DECIMAL(14,4))," & 2 & ")) AS VenExtraAmount, "
                    strCommand2 = strCommand2 + "SUM(ROUND(CAST(-1*(TimeEntry.TEXtraWork) *(TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
                    strCommand2 = strCommand2 + "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)) AS DECIMAL(14,4))," & 2 & ")) AS VenExtraTaxAmount , "
                    strCommand2 = strCommand2 + "SUM(ROUND(CAST((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate AS DECIMAL(14,4))," & 2 & ")) AS VenServiceAmt "
                Case Else
                    strCommand2 = strCommand2 + "SUM(FORMAT((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*(1+(((TimeEntry.tetax1)+ "
                    strCommand2 = strCommand2 + "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)),'" + NumFmtGP + "')) AS VenAmtBillable, "
                    '06/09/2016 For Extra Amount when Do not bill Extra work is checked in time and expense grid
                    strCommand2 = strCommand2 + "SUM(FORMAT(-1 * (TimeEntry.TEXtraWork) * (TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate,'" + NumFmtGP + "')) AS VenExtraAmount, "
                    strCommand2 = strCommand2 + "SUM(FORMAT(-1 * (TimeEntry.TEXtraWork) * (TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
                    strCommand2 = strCommand2 + "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)),'" + NumFmtGP + "')) AS VenExtraTaxAmount, "
                    strCommand2 = strCommand2 + "SUM(FORMAT((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate,'" + NumFmtGP + "')) AS VenServiceAmt "
            End Select
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strCommand2 += " FROM EmployeeControl INNER JOIN ((Project INNER JOIN TimeEntry ON Project.ProjectID = TimeEntry.ProjectID ) INNER JOIN Employee on TimeEntry.EmployeeID = Employee.EmployeeID)"
                strCommand2 += " ON  EmployeeControl.ControlID = Project.ProjectID "
                strCommand2 += " WHERE Employee.IsSub = -1 AND "
            Else
                strCommand2 += "FROM (Project INNER JOIN TimeEntry on Project.ProjectID = TimeEntry.ProjectID) "
                strCommand2 += "INNER JOIN Employee on TimeEntry.EmployeeID = Employee.EmployeeID "
                strCommand2 += "WHERE Employee.IsSub = -1 AND "
            End If
            ' Every fragment ends in AND so the next can follow it. Here the user test comes
            ' before the locking group, because WHERE was already opened for the IsSub condition.
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strCommand2 += "  (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') AND "
            End If

            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strCommand2 = strCommand2 + "(((TimeEntry.TEBillStatus)='L') AND "
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            strCommand2 = strCommand2 + " ((TimeEntry.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}})  AND ((TimeEntry.TEBill)=-1) AND "
                        Case Else
                            strCommand2 = strCommand2 + " ((TimeEntry.BRID)= '{" & Session("BR_SessionGUID").ToString & "}')  AND ((TimeEntry.TEBill)=-1) AND "
                    End Select
                Case Else
                    strCommand2 = strCommand2 + "(((TimeEntry.TEBillStatus)='L') AND "
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            strCommand2 = strCommand2 + " ((TimeEntry.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}}) AND ((TimeEntry.TEBill)=-1) AND "
                        Case Else
                            strCommand2 = strCommand2 + " ((TimeEntry.BRID)= '{" & Session("BR_SessionGUID").ToString & "}') AND ((TimeEntry.TEBill)=-1) AND "
                    End Select
            End Select
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strCommand2 += "((TimeEntry.TEDate) Between '" & tmpDateFrom & "' And '" & tmpDateTo & "') AND "
                Case Else
                    strCommand2 += "((TimeEntry.TEDate) Between #" & tmpDateFrom & "# And #" & tmpDateTo & "#) AND "
            End Select
            strCommand2 = strCommand2 + strFilter
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strCommand2 = strCommand2 + " AND ((TimeEntry.TEPosted)=-1)) "
                Case Else
                    strCommand2 = strCommand2 + " AND ((TimeEntry.TEPosted)=-1)) "
            End Select
            strCommand2 += " GROUP BY TimeEntry.ProjectID "
            strCommand2 = strCommand2 + " ORDER BY TimeEntry.ProjectID; "
            '----------------Create Vendor Service Lines Table----------
            If Not dsNew2.Tables("VTE") Is Nothing Then dsNew2.Tables("VTE").Clear()
            With daNew2
                .SelectCommand.CommandText = strCommand2
                .Fill(dsNew2, "VTE")
            End With

            '-----------------------------------------------------------------------------------------------
            '               Build Query to retrieve vendor Project Expense
            '-----------------------------------------------------------------------------------------------
            strCommand2 = "SELECT ExpenseLog.ProjectID, SUM(ExpenseLog.ELChgAmt) AS VenExp, "
            ' VenExp is the gross charge and VenExpAmt the net after backing out the three tax
            ' rates; the loop takes their difference as vendor expense tax. Unlike PEL, this query
            ' applies no Round and has no extra-tax column.
            strCommand2 = strCommand2 + "Sum(ExpenseLog.ElchgAmt/(1 + ((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100))) as VenExpAmt, "
            strCommand2 = strCommand2 + "Sum( -1 * ExpenseLog.ELXtra * ExpenseLog.ElchgAmt / (1+((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100))) as VenExtraExpAmount "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strCommand2 += " FROM EmployeeControl INNER JOIN ((Project INNER JOIN ExpenseLog ON Project.ProjectID = ExpenseLog.ProjectID ) INNER JOIN Employee on ExpenseLog.EmployeeID = Employee.EmployeeID )"
                strCommand2 += " ON  EmployeeControl.ControlID = Project.ProjectID "
                strCommand2 += " WHERE Employee.IsSub = -1 AND "
            Else
                strCommand2 += "FROM (Project INNER JOIN ExpenseLog on Project.ProjectID = ExpenseLog.ProjectID) "
                strCommand2 += "INNER JOIN Employee on ExpenseLog.EmployeeID = Employee.EmployeeID "
                strCommand2 += "WHERE Employee.IsSub = -1 AND "
            End If
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strCommand2 += " (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') AND "
            End If

            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strCommand2 = strCommand2 + "(((ExpenseLog.ELBilled)='L') AND "
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            strCommand2 = strCommand2 + " ((ExpenseLog.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}}) AND ((ExpenseLog.ELPosted)=-1) AND "
                        Case Else
                            strCommand2 = strCommand2 + " ((ExpenseLog.BRID)= '{" & Session("BR_SessionGUID").ToString & "}') AND ((ExpenseLog.ELPosted)=-1) AND "
                    End Select
                Case Else
                    strCommand2 = strCommand2 + "(((ExpenseLog.ELBilled)='L') AND "
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            strCommand2 = strCommand2 + " ((ExpenseLog.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}}) AND ((ExpenseLog.ELPosted)=-1) AND "
                        Case Else
                            strCommand2 = strCommand2 + " ((ExpenseLog.BRID)= '{" & Session("BR_SessionGUID").ToString & "}') AND ((ExpenseLog.ELPosted)=-1) AND "
                    End Select
            End Select

            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strCommand2 = strCommand2 + "((ExpenseLog.ELBillable)=-1) AND "
                Case Else
                    strCommand2 = strCommand2 + "((ExpenseLog.ELBillable)=-1) AND "
            End Select

            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strCommand2 = strCommand2 + "((ExpenseLog.ELDate) Between '" & tmpDateFrom & "' And '" & tmpDateTo & "') AND "
                Case Else
                    strCommand2 = strCommand2 + "((ExpenseLog.ELDate) Between #" & tmpDateFrom & "# And #" & tmpDateTo & "#) AND "
            End Select
            strCommand2 = strCommand2 & strFilter & ") "
            strCommand2 += " GROUP BY ExpenseLog.ProjectID "
            strCommand2 += " ORDER BY ExpenseLog.ProjectID;"
            '----------------Create Vendor Expense Table----------
            If Not dsNew2.Tables("VEL") Is Nothing Then dsNew2.Tables("VEL").Clear()
            With daNew2
                .SelectCommand.CommandText = strCommand2
                .Fill(dsNew2, "VEL")
            End With

            '-----------------------------------------------------------------------------------------------
            '                           Build Query to retrieve transaction info
            '-----------------------------------------------------------------------------------------------
            '15250 Changed Conditions between 2 table Project and TransactionTable from Inner Join to Left Join, so that following fields are immediately substituted with Prev, but can be changed later if rules are applied to this project
            strCommand2 = "SELECT SUM(TransactionTable.TransactionPayAmtApplied) AS AmtPaid, "
            ' Lifetime billing history per project from TransactionTable. It gives totals billed
            ' and paid, AmtOwed as their difference, and the running ToDate columns the loop
            ' copies into the fs_ arrays. Project attributes pass through MAX or MIN only because
            ' the query groups by Project.ProjectID. This query has no date or GUID test, so every
            ' project matching strFilter yields a row, and this table's row count sizes every
            ' array.
            strCommand2 = strCommand2 + "SUM(TransactionTable.TransactionInvBillAmt) AS AmtBilled, (Sum(TransactionTable.TransactionInvBillAmt))-(Sum(TransactionTable.TransactionPayAmtApplied)) AS AmtOwed, "
            strCommand2 = strCommand2 + "SUM(TransactionTable.ServiceAmt) AS ServiceAmtBilledtoDate, SUM(TransactionTable.ExpAmt) AS ExpAmtBilledtoDate, "
            strCommand2 = strCommand2 + "SUM(TransactionTable.ServiceTaxAmt) AS ServiceTaxAmtBilledtoDate, "
            strCommand2 &= "SUM(TransactionTable.MainServiceTaxAmt) AS MSTBilledToDate, "
            strCommand2 &= "SUM(TransactionTable.MainExpenseTaxAmt) AS METBilledToDate, "
            strCommand2 = strCommand2 + "SUM(TransactionTable.ExpTaxAmt) AS ExpTaxAmtBilledToDate, "
            strCommand2 = strCommand2 + "SUM(TransactionTable.ExtraAmount) AS ExtraAmountBilledToDate, "
            strCommand2 = strCommand2 + "SUM(TransactionTable.RetainageAmount) AS RetainageAmountToDate, "
            strCommand2 = strCommand2 + "SUM(TransactionTable.FixedFee) AS FixedFeeToDate, "
            strCommand2 = strCommand2 + "SUM(TransactionTable.RetainagePayAmt) AS RetainagePayAmtToDate, "
            strCommand2 = strCommand2 + "SUM(TransactionTable.ExtraTaxAmount) AS ExtraTaxAmtBilledToDate, "
            strCommand2 = strCommand2 + "SUM(TransactionTable.ExtraExpAmount) AS ExtraExpAmountBilledToDate, "
            strCommand2 = strCommand2 + "SUM(TransactionTable.ExtraExpTaxAmount) AS ExtraExpTaxAmtBilledToDate, "

            strCommand2 = strCommand2 + "Max(Project.ClientID) AS ClientID, Max(Project.CliConID) as CliConID, Max(Project.EmployeeID) AS ProjMgr, "
            strCommand2 = strCommand2 + "Min(Project.Joint_Invoice) AS Joint_Invoice, Max(Project.PercentComplete) AS PercentComplete, "
            strCommand2 = strCommand2 + "Max(Project.ProjectBillSchedRecurrAmt) AS RecurrAmt, Max(Project.ProjectBillSchedFreq) "
            strCommand2 = strCommand2 + "AS BSFreq, Project.ProjectID AS ProjID, Max(Project.ProjectName) AS Description, Max(Project.ProjectPONum) as ProjectPONum, "
            strCommand2 = strCommand2 + "Max(Project.ProjectConType) AS ConType, Max(Project.ProjectConAmt) AS ConAmt, Max(Project.DueDate) AS DueDate, "
            strCommand2 = strCommand2 + "Max(Project.ParentProjectID) AS ParentProject,"
            strCommand2 = strCommand2 + "Max(Project.PhaseDescription) as PhaseDescription,"
            strCommand2 = strCommand2 + "Max(Project.ProjectStatus) as ProjectStatus,"
            ' On SQL, TermID and CurrencyID are converted to VARCHAR(40) inside MAX, so they
            ' arrive as text. Other providers return them as stored, and the loop copies them with
            ' Convert.ToString either way.
            Select Case UCase(Session("gs_DataProvider")).ToUpper
                Case "SQL"
                    strCommand2 = strCommand2 + "Max(CONVERT(VARCHAR(40),Project.TermID)) as TermID, Max(CONVERT(VARCHAR(40),Project.CurrencyID)) as CurrencyID, "
                Case Else
                    strCommand2 = strCommand2 + "Max(Project.TermID) as TermID, Max(Project.CurrencyID) as CurrencyID, "
            End Select
            strCommand2 = strCommand2 + "Max(Project.MainServiceTax) as MainServiceTax, Max(Project.MainExpenseTax) as MainExpenseTax, Max(Project.SelectionFlag) AS SelectionFlag "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strCommand2 += " FROM EmployeeControl INNER JOIN (Project LEFT JOIN TransactionTable ON Project.ProjectID = TransactionTable.ProjectID)"
                strCommand2 += " ON EmployeeControl.ControlID = Project.ProjectID  "
            Else
                strCommand2 += " FROM Project LEFT JOIN TransactionTable ON Project.ProjectID = TransactionTable.ProjectID "
            End If

            strCommand2 = strCommand2 + " WHERE (" & strFilter & ") "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strCommand2 += " AND (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') "
            End If
            ' The late-fee test keeps NULL so that projects with no transactions at all, whose
            ' LEFT JOIN columns are all NULL, still appear. Late-fee invoices are left out of
            ' every history total.
            strCommand2 += "AND (TransactionTable.IsLateFeeInvoice IS NULL OR TransactionTable.IsLateFeeInvoice = 0) "
            strCommand2 += " GROUP BY Project.ProjectID "
            strCommand2 = strCommand2 + " ORDER BY Project.ProjectID; "
            '----------------Create Transactions Table----------
            If Not dsNew2.Tables("PTran") Is Nothing Then dsNew2.Tables("PTran").Clear()
            With daNew2
                .SelectCommand.CommandText = strCommand2
                .Fill(dsNew2, "PTran")
            End With

            '-----------------------------------------------------------------------------------------------
            '                           Build Query to retrieve Payment info
            '-----------------------------------------------------------------------------------------------
            If UCase(Session("gs_DataProvider")).ToUpper = "SQL" Then
                ' Retainer payments per project: payments with PayRetainer -1, joined to the
                ' transactions that reference them, summed as RetPayAmt and keyed by
                ' TransactionTable.ProjectID. The loop matches on that column, so a payment with
                ' no linked transaction matches no project.
                strCommand2 = "SELECT Max(CONVERT(VARCHAR(40),Payment.PayID)) AS MaxOfPayID, Max(Payment.ClientID) "
            Else
                strCommand2 = "SELECT Max(Payment.PayID) AS MaxOfPayID, Max(Payment.ClientID) "
            End If
            strCommand2 += "AS MaxOfClientID, Sum(Payment.PayAmt) AS RetPayAmt, TransactionTable.ProjectID "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strCommand2 += " FROM EmployeeControl INNER JOIN (Payment INNER JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID)"
                strCommand2 += " ON EmployeeControl.ControlID = TransactionTable.ProjectID  "
            Else
                strCommand2 += " FROM Payment LEFT JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID "
            End If

            strCommand2 += "WHERE (Payment.PayRetainer = -1) "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strCommand2 += " AND (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') "
            End If
            strCommand2 += "AND (TransactionTable.IsLateFeeInvoice IS NULL OR TransactionTable.IsLateFeeInvoice = 0) "
            strCommand2 += " GROUP BY TransactionTable.ProjectID "
            strCommand2 += " ORDER BY TransactionTable.ProjectID;"
            '----------------Create Payments Table----------
            If Not dsNew2.Tables("Pay") Is Nothing Then dsNew2.Tables("Pay").Clear()
            With daNew2
                .SelectCommand.CommandText = strCommand2
                .Fill(dsNew2, "Pay")
            End With


            '-----------------------------------------------------------------------------------------------
            '                           Build Query to retrieve Actual Retainer Applied info
            '-----------------------------------------------------------------------------------------------
            strCommand2 = "SELECT TransactionTable.ProjectID, Sum(TransactionTable.PRA) AS RetAmtApplied, "
            ' PRA is summed per project as RetAmtApplied, and CRA as ClientRetAmtApplied, over
            ' transactions whose InvRetainerAmtApplied is non-zero. The loop subtracts
            ' RetAmtApplied from RetPayAmt to get the project retainer still available.
            strCommand2 = strCommand2 + "SUM(TransactionTable.CRA) AS ClientRetAmtApplied "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strCommand2 += " FROM EmployeeControl INNER JOIN TransactionTable ON EmployeeControl.ControlID = TransactionTable.ProjectID  "
            Else
                strCommand2 += " FROM TransactionTable "
            End If
            strCommand2 = strCommand2 + " WHERE (TransactionTable.InvRetainerAmtApplied <> 0) "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strCommand2 += " AND (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') "
            End If
            strCommand2 += "AND (TransactionTable.IsLateFeeInvoice IS NULL OR TransactionTable.IsLateFeeInvoice = 0) "
            strCommand2 += " GROUP BY TransactionTable.ProjectID "
            strCommand2 = strCommand2 + " ORDER BY TransactionTable.ProjectID; "
            '----------------Create Transactions Table----------
            If Not dsNew2.Tables("Transac") Is Nothing Then dsNew2.Tables("Transac").Clear()
            With daNew2
                .SelectCommand.CommandText = strCommand2
                .Fill(dsNew2, "Transac")
            End With
            '----------------Get Actual Retainer Applied based on the client id----------
            strCommand2 = "SELECT TransactionTable.ClientID, Sum(TransactionTable.CRA) AS ClientRetAmtApplied "
            ' These client-wide CRA totals carry no user or late-fee filter. A client's applied
            ' client-level retainer therefore counts every one of its projects, including ones
            ' this user cannot see.
            strCommand2 += "FROM TransactionTable WHERE (TransactionTable.InvRetainerAmtApplied <> 0) "
            strCommand2 += "GROUP BY TransactionTable.ClientID "
            strCommand2 += "ORDER BY TransactionTable.ClientID; "
            If Not dsNew2.Tables("Transac2") Is Nothing Then dsNew2.Tables("Transac2").Clear()
            With daNew2
                .SelectCommand.CommandText = strCommand2
                .Fill(dsNew2, "Transac2")
            End With

            '----------------Get Client Level Retainer Available to be Applied ----------
            If UCase(Session("gs_DataProvider")).ToUpper = "SQL" Then
                ' The client-level retainer pool is the retainer payments whose linked transaction
                ' carries the ProjectID '{CLIENT RETAINER}', summed per client. The loop finds a
                ' client's row through MaxOfClientID and subtracts the CRA total from Transac2 to
                ' get ClientRetAvail.
                strCommand2 = "SELECT Max(CONVERT(VARCHAR(40),Payment.PayID)) AS MaxOfPayID, Max(Payment.ClientID) "
            Else
                strCommand2 = "SELECT Max(Payment.PayID) AS MaxOfPayID, Max(Payment.ClientID) "
            End If
            strCommand2 += "AS MaxOfClientID, Sum(Payment.PayAmt) AS ClientRetPayAmt "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strCommand2 += " FROM EmployeeControl INNER JOIN (Payment INNER JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID)"
                strCommand2 += " ON EmployeeControl.ControlID = TransactionTable.ProjectID  "
            Else
                strCommand2 += " FROM Payment LEFT JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID "
            End If

            strCommand2 += "WHERE (((Payment.PayRetainer) = -1) AND TransactionTable.ProjectID = '{CLIENT RETAINER}') "
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strCommand2 += " AND (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & Session("gs_UserID") & "') "
            End If
            strCommand2 += " GROUP BY TransactionTable.ClientID "
            strCommand2 += " ORDER BY TransactionTable.ClientID;"
            '----------------Create Payments Table----------
            If Not dsNew2.Tables("ClientRetPaid") Is Nothing Then dsNew2.Tables("ClientRetPaid").Clear()
            With daNew2
                .SelectCommand.CommandText = strCommand2
                .Fill(dsNew2, "ClientRetPaid")
            End With
            ' The per-slot arrays are emptied before being resized, so no value from a previous
            ' call survives into this one.
            Erase fs_Grp, fs_ProjID, fs_Description, fs_ConType, fs_ConAmt, fs_InvNum, fs_DueDate, fs_VenServiceAmt, fs_VenServiceTaxAmt, fs_VenExpAmt
            Erase fs_VenExpTaxAmt, fs_HasRules, fs_WUD, fs_ExpMarkup, fs_ClientRetAvail, fs_ClientRetApplied, fs_ActualServiceAmt, fs_PONum, fs_Memo2, fs_TermID
            Erase fs_CurID, fs_AmtBilled, fs_AmtPaid, fs_AmtOwed, fs_Hrs, fs_AmtBillable, fs_Exp, fs_Retainer, fs_Discount, fs_AmtNextDue, fs_Bill
            Erase fs_Joint, fs_ClientID, fs_ProjMgr, fs_Row, fs_BillSched, fs_BSDCounter, fs_Memo, fs_RetPaid, fs_RetApply, fs_RetAvail
            Erase fs_ExtraAmount, fs_ExtraAmountBilledToDate
            Erase fs_ServiceAmt, fs_ExpAmt, fs_ServiceTaxAmt, fs_ExpTaxAmt, fs_ProjJointFlag, fs_InvDate, fs_CliConID, fs_MainServiceTax, fs_MainExpenseTax, fs_MainServiceTaxAmt, fs_MainExpenseTaxAmt
            Erase fs_PercentComplete, fs_ServiceAmtBilledtoDate, fs_ExpAmtBilledtoDate, fs_USEDWUD

            Erase fs_ServiceTaxAmtBilledtoDate, fs_MSTBilledToDate, fs_METBilledToDate, fs_ExpTaxAmtBilledToDate, fs_RetainageAmt, fs_retainageTillDate, fs_fixedFee, fs_fixedFeeToDate, fs_ProjectFixedFee, fs_MaxRetainageAmt
            Erase fs_ExcludeServiceLineTaxes, fs_ExcludeExpenseLineTaxes, fs_ExpensesPartOfContract, fs_SkipCustomInvoiceUpdate
            Erase fs_RetainagePayAmtToDate, fs_ExtraTaxAmount, fs_ExtraExpAmount, fs_ExtraExpTaxAmount, fs_ExtraTaxAmtBilledToDate, fs_ExtraExpAmountBilledToDate, fs_ExtraExpTaxAmtBilledToDate
            ' Every array is ReDim'd with Rows2 as its upper bound. VB bounds are inclusive, so
            ' each array has Rows2 + 1 elements, one more than the number of projects the loop can
            ' accept.
            Rows2 = 0
            Rows2 = dsNew2.Tables("PTran").Rows.Count
            ReDim fs_Grp(Rows2), fs_ProjID(Rows2), fs_Description(Rows2), fs_ConType(Rows2), fs_ConAmt(Rows2), fs_InvNum(Rows2), fs_DueDate(Rows2), fs_VenServiceAmt(Rows2)
            ReDim fs_VenServiceTaxAmt(Rows2), fs_VenExpAmt(Rows2), fs_VenExpTaxAmt(Rows2), fs_HasRules(Rows2), fs_WUD(Rows2), fs_ExpMarkup(Rows2), fs_ClientRetAvail(Rows2)
            ReDim fs_ClientRetApplied(Rows2), fs_ActualServiceAmt(Rows2), fs_PONum(Rows2), fs_Memo2(Rows2), fs_TermID(Rows2), fs_CurID(Rows2), fs_AmtBilled(Rows2), fs_AmtPaid(Rows2)
            ReDim fs_AmtOwed(Rows2), fs_Hrs(Rows2), fs_AmtBillable(Rows2), fs_Exp(Rows2), fs_Retainer(Rows2), fs_Discount(Rows2), fs_AmtNextDue(Rows2), fs_Bill(Rows2)
            ReDim fs_Joint(Rows2), fs_ClientID(Rows2), fs_ParentProject(Rows2), fs_PhaseDescription(Rows2), fs_ProjectStatus(Rows2), fs_ProjMgr(Rows2), fs_Row(Rows2), fs_BillSched(Rows2), fs_BSDCounter(Rows2), fs_Memo(Rows2)
            ReDim fs_RetPaid(Rows2), fs_RetApply(Rows2), fs_RetAvail(Rows2), fs_ExtraAmount(Rows2), fs_ExtraAmountBilledToDate(Rows2), fs_ServiceAmt(Rows2), fs_ExpAmt(Rows2), fs_ServiceTaxAmt(Rows2), fs_ExpTaxAmt(Rows2), fs_ProjJointFlag(Rows2)
            ReDim fs_InvDate(Rows2), fs_CliConID(Rows2), fs_MainServiceTax(Rows2), fs_MainExpenseTax(Rows2), fs_MainServiceTaxAmt(Rows2), fs_MainExpenseTaxAmt(Rows2), fs_PercentComplete(Rows2)
            ReDim fs_TotalLabour(Rows2), fs_TotalExpense(Rows2), fs_ServiceAmtBilledtoDate(Rows2), fs_ServiceTaxAmtBilledtoDate(Rows2), fs_MSTBilledToDate(Rows2)
            ReDim fs_METBilledToDate(Rows2), fs_ExpAmtBilledtoDate(Rows2), fs_ExpTaxAmtBilledToDate(Rows2), fs_USEDWUD(Rows2), fs_RetainageAmt(Rows2), fs_retainageTillDate(Rows2), fs_MaxRetainageAmt(Rows2)
            ReDim fs_fixedFee(Rows2), fs_fixedFeeToDate(Rows2), fs_ProjectFixedFee(Rows2), fs_ExcludeServiceLineTaxes(Rows2), fs_ExcludeExpenseLineTaxes(Rows2), fs_ExpensesPartOfContract(Rows2), fs_SkipCustomInvoiceUpdate(Rows2)
            ReDim fs_RetainagePayAmtToDate(Rows2), fs_ExtraTaxAmount(Rows2), fs_ExtraExpAmount(Rows2), fs_ExtraExpTaxAmount(Rows2), fs_ExtraTaxAmtBilledToDate(Rows2), fs_ExtraExpAmountBilledToDate(Rows2), fs_ExtraExpTaxAmtBilledToDate(Rows2) 'PERFORMANCE
            '-------------|---------|----------------------- Service Info --------------------------------------------------|----------------------- Expense Info --------------------------|
            'Project ID   | Client  | Net Service Amnt    | Net Service Tax | Gross Amount     | Net Exp. Amnt.    | Net Exp. Tax   | Gross Amount |
            'DSort        | EF1     | EF3                 | EF5             | EF7 | ODec2      | EF9                 | EF10           | EF12         |
            Dim strProjId, strClientId As String     'Holds the ProjectID that is going to be used to search the transaction table
            Dim Count As Integer                                   'Holds the count of records in the table collection
            Dim strFinalMSTValue As String
            Dim strFinalMETValue As String
            Dim decServiceTaxAmount As Decimal
            Dim strParameters As String
            Dim selectionFlagValue As Integer
            Dim strTmp As String
            Dim strLastProjId As String = ""
            Dim strLastClientId As String = ""
            Dim intVCount As Integer = -1                          'Holds the index at which the data is being saved in the arrays, needs to be -1 since 1st time loop runs this variable will be incremented instantly
            Count = dsNew2.Tables("PTran").Rows.Count
            'PERFORMANCE END

            For j2 = 0 To Count - 1
                ' Each PTran row is one candidate project. NewProject2 starts False and turns True
                ' the first time the project turns up in PTE, PEL or a due billing schedule. Only
                ' then does intVCount advance, so slots are packed with no gaps.
                NewProject2 = False
                With dsNew2.Tables!PTran
                    ' Appending "" turns a DBNull column into an empty string instead of failing
                    ' the assignment.
                    strProjId = .Rows(j2)!ProjID & ""
                    strClientId = .Rows(j2)!ClientID & ""
                    ' A SelectionFlag of -1 later exempts the project from the minimum-bill-amount
                    ' cut. Null is treated as 0.
                    If Not IsDBNull(.Rows(j2)!SelectionFlag) Then 'OCT-09-2013- For Modularization SelectionFlag
                        selectionFlagValue = .Rows(j2)!SelectionFlag & ""
                    Else
                        selectionFlagValue = 0
                    End If

                    '<---------------------Service Info----------------->
                    If dsNew2.Tables!PTE.Rows.Count > 0 Then
                        '-----------------Service Info------------
                        '---I did strange things with the join so that I could use a "where all columns are null or zero condition"
                        drBill2 = dsNew2.Tables!PTE.Select("ProjectID = '" & strProjId.Replace("'", "''") & "'")
                        ' Lookups use DataTable.Select with the ID's single quotes doubled, so an
                        ' apostrophe in a project ID keeps the filter expression valid. Each
                        ' helper table has at most one row per project, hence drBill2(0).
                        If drBill2.Length > 0 Then
                            NewProject2 = True    'NEw Project Found
                            ' Time was found, so the project claims the next slot. intVCount
                            ' starts at -1, so the first billable project lands in slot 0.
                            intVCount = intVCount + 1    'Instantly increments Row determining variable
                            If Not IsDBNull(drBill2(0)!AmtBillable) Then
                                ' The gross amount is stored as text, rounded to
                                ' gs_DecimalPlacesForAmounts places.
                                fs_AmtBillable(intVCount) = FormatNumber(drBill2(0)!AmtBillable, mdlGProc.gs_DecimalPlacesForAmounts)
                            Else
                                fs_AmtBillable(intVCount) = "0"
                            End If
                            If Not IsDBNull(drBill2(0)!Hrs) Then
                                fs_Hrs(intVCount) = CStr(drBill2(0)!Hrs)
                            Else
                                fs_Hrs(intVCount) = "0"
                            End If
                            If Not IsDBNull(drBill2(0)!ServiceAmt) Then
                                fs_ServiceAmt(intVCount) = FormatNumber(drBill2(0)!ServiceAmt, mdlGProc.gs_DecimalPlacesForAmounts)
                                ' ActualServiceAmt keeps the service value as recorded. The
                                ' recurring and schedule branches later overwrite ServiceAmt and
                                ' divide it by this copy to get a new WUD ratio.
                                fs_ActualServiceAmt(intVCount) = fs_ServiceAmt(intVCount)
                            Else
                                fs_ServiceAmt(intVCount) = "0"
                                fs_ActualServiceAmt(intVCount) = "0"
                            End If

                            ' WUD and ExpMarkup default to 1 here. The recurring and schedule
                            ' branches replace WUD with a computed ratio.
                            fs_WUD(intVCount) = "1"       '-------Set Default Value
                            fs_ExpMarkup(intVCount) = "1"
                            '----Used for Distribute

                            If Not IsDBNull(drBill2(0)!AvgofWUD) Then
                                If drBill2(0)!AvgofWUD <> 1 Then
                                    fs_USEDWUD(Rows2) = "-1"
                                Else
                                    fs_USEDWUD(Rows2) = "0"
                                End If
                            Else
                                fs_USEDWUD(Rows2) = "0"
                            End If

                            '06/09/2016 For Extra Amount when Do not bill Extra work is checked in time and expense grid
                            If Not IsDBNull(drBill2(0)!ExtraAmount) Then
                                ' Extra amounts keep the provider's numeric text. Values under
                                ' 0.01 in magnitude are cleared to "0" near the end of the loop.
                                fs_ExtraAmount(intVCount) = CStr(drBill2(0)!ExtraAmount)
                            Else
                                fs_ExtraAmount(intVCount) = "0"
                            End If
                            If Not IsDBNull(drBill2(0)!ExtraTaxAmount) Then
                                fs_ExtraTaxAmount(intVCount) = CStr(drBill2(0)!ExtraTaxAmount)
                            Else
                                fs_ExtraTaxAmount(intVCount) = "0"
                            End If

                            ' Service tax is derived rather than queried, as gross minus net: 1050
                            ' − 1000 = 50.
                            fs_ServiceTaxAmt(intVCount) = CDec(fs_AmtBillable(intVCount)) - CDec(fs_ServiceAmt(intVCount))
                        End If
                    End If

                    '<---------------------Expense Info----------------->
                    If dsNew2.Tables!PEL.Rows.Count <> 0 Then
                        drBill2 = dsNew2.Tables!PEL.Select("ProjectID = '" & strProjId.Replace("'", "''") & "'")
                        If drBill2.Length > 0 Then
                            ' A project with expenses but no time in range claims its slot here
                            ' instead.
                            If Not NewProject2 Then
                                intVCount = intVCount + 1
                                NewProject2 = True
                            End If
                            If Not IsDBNull(drBill2(0)!Exp) Then
                                fs_Exp(intVCount) = CStr(drBill2(0)!Exp)
                            Else
                                fs_Exp(intVCount) = "0"
                            End If

                            'Total Expense = Marked up Expense (above) + Expense Tax Amount (below)---------
                            If Not IsDBNull(drBill2(0)!ExpAmt) Then
                                fs_ExpAmt(intVCount) = CStr(drBill2(0)!ExpAmt)
                            Else
                                fs_ExpAmt(intVCount) = "0"
                            End If

                            If Not IsDBNull(drBill2(0)!ExtraExpAmount) Then
                                fs_ExtraExpAmount(intVCount) = CStr(drBill2(0)!ExtraExpAmount)
                            Else
                                fs_ExtraExpAmount(intVCount) = "0"
                            End If
                            If Not IsDBNull(drBill2(0)!ExtraExpTaxAmount) Then
                                fs_ExtraExpTaxAmount(intVCount) = CStr(drBill2(0)!ExtraExpTaxAmount)
                            Else
                                fs_ExtraExpTaxAmount(intVCount) = "0"
                            End If

                            ' Expense tax is the gross charge minus the net, e.g. 105 − 100 = 5.
                            fs_ExpTaxAmt(intVCount) = CDec(fs_Exp(intVCount)) - CDec(fs_ExpAmt(intVCount))
                        End If
                    End If

                    '<-------------------Vendor Service Amount--------------->
                    If dsNew2.Tables!VTE.Rows.Count > 0 Then
                        '---I did strange things with the join so that I could use a "where all columns are null or zero condition"
                        drBill2 = dsNew2.Tables!VTE.Select("ProjectID = '" & strProjId.Replace("'", "''") & "'")
                        ' The vendor sections never claim a slot. They write into whatever slot
                        ' the time or expense section claimed for this project.
                        If drBill2.Length > 0 Then
                            If Not IsDBNull(drBill2(0)!VenAmtBillable) Then
                                If Not IsDBNull(drBill2(0)!VenServiceAmt) Then
                                    fs_VenServiceAmt(intVCount) = FormatNumber(drBill2(0)!VenServiceAmt, mdlGProc.gs_DecimalPlacesForAmounts)
                                    ' Vendor tax is the rounded gross minus the raw net. Both
                                    ' columns must be present; otherwise both vendor amounts are
                                    ' set to "0".
                                    fs_VenServiceTaxAmt(intVCount) = FormatNumber(drBill2(0)!VenAmtBillable, mdlGProc.gs_DecimalPlacesForAmounts) - drBill2(0)!VenServiceAmt
                                Else
                                    fs_VenServiceAmt(intVCount) = "0"
                                    fs_VenServiceTaxAmt(intVCount) = "0"
                                End If
                            Else
                                fs_VenServiceAmt(intVCount) = "0"
                                fs_VenServiceTaxAmt(intVCount) = "0"
                            End If
                        End If
                    End If

                    '<-------------------Vendor Expense Amount-------------->
                    If dsNew2.Tables!VEL.Rows.Count <> 0 Then
                        drBill2 = dsNew2.Tables!VEL.Select("ProjectID = '" & strProjId.Replace("'", "''") & "'")
                        If drBill2.Length > 0 Then
                            If Not IsDBNull(drBill2(0)!VenExp) Then
                                If Not IsDBNull(drBill2(0)!VenExpAmt) Then
                                    ' Vendor expense tax is the gross charge minus the net, e.g.
                                    ' VenExp 105 and VenExpAmt 100 give 5.
                                    fs_VenExpAmt(intVCount) = drBill2(0)!VenExpAmt
                                    fs_VenExpTaxAmt(intVCount) = drBill2(0)!VenExp - drBill2(0)!VenExpAmt
                                Else
                                    fs_VenExpAmt(intVCount) = "0"
                                    fs_VenExpTaxAmt(intVCount) = "0"
                                End If
                            Else
                                fs_VenExpAmt(intVCount) = "0"
                                fs_VenExpTaxAmt(intVCount) = "0"
                            End If
                        End If
                    End If

                    '<------------------BILLING SCHEDULES------------------>
                    'strcommand2 is refering to Billing Schedule

                    strCommand2 = "SELECT COUNT(*) FROM BillingScheduleDetail "
                    ' Billing schedules are checked in two steps. The first asks whether the
                    ' project has any open schedule lines (status null, 'N' or 'L'). Only if it
                    ' does, the second asks whether any open line is dated today or earlier. A due
                    ' line claims a slot even when the project has no time or expenses in range.
                    strCommand2 += "WHERE ((BSDStatus Is Null) OR (BSDStatus ='N') OR (BSDStatus ='L')) AND "
                    strCommand2 = strCommand2 + "(ProjectID='" & strProjId & "')"
                    strTmp = gf_ExecuteQueryScalar(strCommand2, CType(Session("cnGlobal"), OleDbConnection))

                    ' An empty or "0" scalar result means no open lines, so the date-bounded
                    ' second query is skipped.
                    If strTmp <> "" And strTmp <> "0" Then        'If did not find any record in Billing schedule table, there is no need to execute this query
                        strCommand2 = "SELECT Count(*) FROM BillingScheduleDetail "
                        strCommand2 += "WHERE ((BSDStatus Is Null) OR (BSDStatus ='N') OR (BSDStatus ='L')) AND "
                        strCommand2 = strCommand2 + "(ProjectID='" & strProjId & "') AND "

                        Select Case UCase(Session("gs_DataProvider"))    'only checking those whose due date has been reached
                            'Changed the sign from "<" to "<="
                            Case "SQL"
                                strCommand2 += "(BSDDate <= '" & MakeUSDATE(Today(), False) & "')"
                            Case Else
                                strCommand2 += "(BSDDate <= #" & MakeUSDATE(Today(), False) & "#)"
                        End Select
                        strTmp = gf_ExecuteQueryScalar(strCommand2, CType(Session("cnGlobal"), OleDbConnection))
                        If strTmp <> "" And strTmp <> "0" Then
                            '-------ONLY Add the billing schedule info if it has not been included in the final amt due of another schedule-----------
                            If Not NewProject2 Then
                                NewProject2 = True
                                intVCount = intVCount + 1
                            End If
                        End If
                    End If
                    ' A project with no time, no expenses and no due schedule line is skipped.
                    ' Nothing below runs for it, and intVCount stays where it was.
                    If Not NewProject2 Then GoTo NextProject
                    '</------------------BILLING SCHEDULES------------------>
                    If fs_AmtBillable(intVCount) = "" Then fs_AmtBillable(intVCount) = "0"
                    ' Every amount the sections above did not set is defaulted to "0", so the
                    ' CDec/CDbl arithmetic below never parses an empty value. A slot claimed only
                    ' by a billing schedule reaches this point with all of them unset.
                    If fs_Hrs(intVCount) = "" Then fs_Hrs(intVCount) = "0"
                    If fs_Exp(intVCount) = "" Then fs_Exp(intVCount) = "0"
                    '06/09/2016 For Extra Amount when Do not bill Extra work is checked in time and expense grid
                    If Me.fs_ExtraAmount(intVCount) = "" Then Me.fs_ExtraAmount(intVCount) = "0"
                    ' Change Start 20110609
                    If Me.fs_ExtraAmountBilledToDate(intVCount) = "" Then Me.fs_ExtraAmountBilledToDate(intVCount) = "0"
                    If Me.fs_ExtraTaxAmtBilledToDate(intVCount) = "" Then Me.fs_ExtraTaxAmtBilledToDate(intVCount) = "0"
                    If Me.fs_ExtraExpAmountBilledToDate(intVCount) = "" Then Me.fs_ExtraExpAmountBilledToDate(intVCount) = "0"
                    If Me.fs_ExtraExpTaxAmtBilledToDate(intVCount) = "" Then Me.fs_ExtraExpTaxAmtBilledToDate(intVCount) = "0"
                    ' Change End
                    If fs_ServiceAmt(intVCount) = "" Then fs_ServiceAmt(intVCount) = "0"
                    If fs_ServiceTaxAmt(intVCount) = "" Then fs_ServiceTaxAmt(intVCount) = "0"
                    If fs_ActualServiceAmt(intVCount) = "" Then fs_ActualServiceAmt(intVCount) = "0"
                    If fs_VenServiceAmt(intVCount) = "" Then fs_VenServiceAmt(intVCount) = "0"
                    If fs_VenServiceTaxAmt(intVCount) = "" Then fs_VenServiceTaxAmt(intVCount) = "0"
                    If fs_VenExpAmt(intVCount) = "" Then fs_VenExpAmt(intVCount) = "0"
                    If fs_VenExpTaxAmt(intVCount) = "" Then fs_VenExpTaxAmt(intVCount) = "0"
                    If fs_ExpAmt(intVCount) = "" Then fs_ExpAmt(intVCount) = "0"
                    If fs_ExpTaxAmt(intVCount) = "" Then fs_ExpTaxAmt(intVCount) = "0"

                    ' The retainer fields are defaulted too. The Pay and Transac sections below
                    ' leave them untouched when their tables have no rows at all.
                    If Trim(Me.fs_RetPaid(intVCount)) = "" Then Me.fs_RetPaid(intVCount) = "0"
                    If Trim(Me.fs_RetApply(intVCount)) = "" Then Me.fs_RetApply(intVCount) = "0"
                    If Me.fs_ExtraTaxAmount(intVCount) = "" Then Me.fs_ExtraTaxAmount(intVCount) = "0"
                    If Me.fs_ExtraExpAmount(intVCount) = "" Then Me.fs_ExtraExpAmount(intVCount) = "0"
                    If Me.fs_ExtraExpTaxAmount(intVCount) = "" Then Me.fs_ExtraExpTaxAmount(intVCount) = "0"
                    ' Each slot starts with no rules and a WUD of 1. HasRules becomes "-1" when a
                    ' recurring amount or a billing schedule applies, which protects the slot from
                    ' the minimum-bill cut.
                    fs_HasRules(intVCount) = "0"
                    fs_WUD(intVCount) = "1"

                    ' The project's retainer paid comes from Pay. When Pay has rows but none for
                    ' this project, RetPaid is "0".
                    If dsNew2.Tables!Pay.Rows.Count <> 0 Then
                        drBill2 = dsNew2.Tables!Pay.Select("ProjectID = '" & strProjId.Replace("'", "''") & "'")
                        If drBill2.Length > 0 Then
                            If Not IsDBNull(drBill2(0)!RetPayAmt) Then
                                fs_RetPaid(intVCount) = CStr(drBill2(0)!RetPayAmt)
                            Else
                                fs_RetPaid(intVCount) = "0"
                            End If
                        Else
                            fs_RetPaid(intVCount) = "0"
                        End If
                    End If

                    ' RetApply is the project's retainer already applied on earlier invoices, from
                    ' Transac.
                    If dsNew2.Tables!Transac.Rows.Count <> 0 Then
                        drBill2 = dsNew2.Tables!Transac.Select("ProjectID = '" & strProjId.Replace("'", "''") & "'")
                        If drBill2.Length > 0 Then
                            ' Change Start  20110609
                            If Not IsDBNull(drBill2(0)!RetAmtApplied) Then
                                fs_RetApply(intVCount) = drBill2(0)!RetAmtApplied
                            Else
                                fs_RetApply(intVCount) = "0"
                            End If
                        Else
                            fs_RetApply(intVCount) = "0"
                        End If
                    End If

                    ' The client's total CRA across all its projects, from Transac2. The client
                    ' pool uses it next.
                    If dsNew2.Tables!Transac2.Rows.Count <> 0 Then
                        drBill2 = dsNew2.Tables!Transac2.Select("ClientID = '" & strClientId & "'")
                        If drBill2.Length > 0 Then
                            If Not IsDBNull(drBill2(0)!ClientRetAmtApplied) Then
                                fs_ClientRetApplied(intVCount) = CStr(drBill2(0)!ClientRetAmtApplied)
                            Else
                                fs_ClientRetApplied(intVCount) = "0"
                            End If
                        Else
                            fs_ClientRetApplied(intVCount) = "0"
                        End If
                    End If

                    ' Get clients retainer funds available
                    If dsNew2.Tables!ClientRetPaid.Rows.Count <> 0 Then
                        ' The client pool still available is the client's retainer paid minus the
                        ' client-wide CRA, e.g. 1000 − 600 = 400. Once this is computed,
                        ' ClientRetApplied is reset to "0" so that from then on it records only
                        ' what this bill takes from the client pool.
                        drBill2 = dsNew2.Tables!ClientRetPaid.Select("MaxOfClientID = '" & strClientId & "'")
                        If drBill2.Length > 0 Then
                            If Not IsDBNull(drBill2(0)!ClientRetPayAmt) Then
                                fs_ClientRetAvail(intVCount) = drBill2(0)!ClientRetPayAmt - CDec(fs_ClientRetApplied(intVCount))
                            Else
                                fs_ClientRetAvail(intVCount) = "0"
                            End If
                        Else
                            fs_ClientRetAvail(intVCount) = "0"
                        End If
                    End If

                    ' Initialize ClientRetApplied variable to zero
                    fs_ClientRetApplied(intVCount) = "0"

                    ' Descriptive fields are copied straight from the PTran row. Grp starts blank.
                    fs_Grp(intVCount) = ""
                    fs_ProjID(intVCount) = .Rows(j2)!ProjID & ""
                    fs_Description(intVCount) = .Rows(j2)!Description & ""
                    fs_ConType(intVCount) = .Rows(j2)!ConType & ""
                    If Not IsDBNull(.Rows(j2)!TermID) Then
                        fs_TermID(intVCount) = Convert.ToString(.Rows(j2)!TermID)
                    End If
                    If Not IsDBNull(.Rows(j2)!CurrencyID) Then
                        fs_CurID(intVCount) = Convert.ToString(.Rows(j2)!CurrencyID)
                    End If
                    fs_PONum(intVCount) = .Rows(j2)!ProjectPONum & ""


                    ' DueDate is blank when null; otherwise it is formatted as a short date.
                    If IsDBNull(.Rows(j2)!DueDate) Then
                        fs_DueDate(intVCount) = ""
                    Else : fs_DueDate(intVCount) = Format(.Rows(j2)!DueDate, "Short Date")
                    End If
                    ' Joint_Invoice is copied as stored, including a DBNull value.
                    fs_ProjJointFlag(intVCount) = .Rows(j2)!Joint_Invoice
                    fs_PercentComplete(intVCount) = .Rows(j2)!PercentComplete & ""
                    ' Blank percent complete and main tax rates become "0" because they are
                    ' divided and multiplied later.
                    If fs_PercentComplete(intVCount) = "" Then fs_PercentComplete(intVCount) = "0"

                    fs_MainServiceTax(intVCount) = .Rows(j2)!MainServiceTax & ""
                    If fs_MainServiceTax(intVCount) = "" Then fs_MainServiceTax(intVCount) = "0"
                    fs_MainExpenseTax(intVCount) = .Rows(j2)!MainExpenseTax & ""
                    If fs_MainExpenseTax(intVCount) = "" Then fs_MainExpenseTax(intVCount) = "0"
                    If Not IsDBNull(.Rows(j2)!ConAmt) Then
                        fs_ConAmt(intVCount) = .Rows(j2)!ConAmt
                    Else
                        fs_ConAmt(intVCount) = "0"
                    End If

                    ' History totals pass through CDec before being stored as text. Null history
                    ' becomes "0".
                    If Not IsDBNull(.Rows(j2)!AmtBilled) Then
                        fs_AmtBilled(intVCount) = CStr(CDec(.Rows(j2)!AmtBilled))
                    Else
                        fs_AmtBilled(intVCount) = "0"
                    End If

                    If Not IsDBNull(.Rows(j2)!AmtPaid) Then
                        fs_AmtPaid(intVCount) = CStr(CDec(.Rows(j2)!AmtPaid))
                    Else
                        fs_AmtPaid(intVCount) = "0"
                    End If

                    ' An amount owed within a cent of zero is shown as 0. A project with no
                    ' transactions has a null AmtOwed; it is then rebuilt from billed minus paid,
                    ' both of which are "0" in that case.
                    If Not IsDBNull(.Rows(j2)!AmtOwed) Then
                        If Math.Abs(CDbl(.Rows(j2)!AmtOwed)) < 0.01 Then
                            fs_AmtOwed(intVCount) = "0"
                        Else
                            fs_AmtOwed(intVCount) = CStr(CDec(.Rows(j2)!AmtOwed))
                        End If
                    Else
                        fs_AmtOwed(intVCount) = CDec(fs_AmtBilled(intVCount)) - CDec(fs_AmtPaid(intVCount))
                        If Math.Abs(CDbl(fs_AmtOwed(intVCount))) < 0.01 Then
                            fs_AmtOwed(intVCount) = "0"
                        End If
                    End If

                    ' Each billed-to-date total is copied as a decimal string, or "0" when the
                    ' project has no history of that kind.
                    If Not IsDBNull(.Rows(j2)!ServiceAmtBilledtoDate) Then
                        fs_ServiceAmtBilledtoDate(intVCount) = CStr(CDec(.Rows(j2)!ServiceAmtBilledtoDate))
                    Else
                        fs_ServiceAmtBilledtoDate(intVCount) = "0"

                    End If

                    If Not IsDBNull(.Rows(j2)!ExpAmtBilledtoDate) Then
                        fs_ExpAmtBilledtoDate(intVCount) = CStr(CDec(.Rows(j2)!ExpAmtBilledtoDate))
                    Else
                        fs_ExpAmtBilledtoDate(intVCount) = "0"
                    End If

                    If Not IsDBNull(.Rows(j2)!ExtraAmountBilledtoDate) Then
                        fs_ExtraAmountBilledToDate(intVCount) = CStr(CDec(.Rows(j2)!ExtraAmountBilledtoDate))
                    Else
                        fs_ExtraAmountBilledToDate(intVCount) = "0"

                    End If

                    If Not IsDBNull(.Rows(j2)!ExtraTaxAmtBilledtoDate) Then
                        fs_ExtraTaxAmtBilledToDate(intVCount) = CStr(CDec(.Rows(j2)!ExtraTaxAmtBilledtoDate))
                    Else
                        fs_ExtraTaxAmtBilledToDate(intVCount) = "0"
                    End If

                    If Not IsDBNull(.Rows(j2)!ExtraExpAmountBilledtoDate) Then
                        fs_ExtraExpAmountBilledToDate(intVCount) = CStr(CDec(.Rows(j2)!ExtraExpAmountBilledtoDate))
                    Else
                        fs_ExtraExpAmountBilledToDate(intVCount) = "0"
                    End If
                    If Not IsDBNull(.Rows(j2)!ExtraExpTaxAmtBilledtoDate) Then
                        fs_ExtraExpTaxAmtBilledToDate(intVCount) = CStr(CDec(.Rows(j2)!ExtraExpTaxAmtBilledtoDate))
                    Else
                        fs_ExtraExpTaxAmtBilledToDate(intVCount) = "0"
                    End If
                    ' Change End

                    If Not IsDBNull(.Rows(j2)!ServiceTaxAmtBilledtoDate) Then
                        fs_ServiceTaxAmtBilledtoDate(intVCount) = CStr(CDec(.Rows(j2)!ServiceTaxAmtBilledtoDate))
                    Else
                        fs_ServiceTaxAmtBilledtoDate(intVCount) = "0"
                    End If

                    'OCT-2013-09-MST-Project
                    If Not IsDBNull(.Rows(j2)!MSTBilledToDate) Then
                        fs_MSTBilledToDate(intVCount) = CStr(CDec(.Rows(j2)!MSTBilledToDate))
                    Else
                        fs_MSTBilledToDate(intVCount) = "0"
                    End If

                    'OCT-2013-09-MST-Project
                    If Not IsDBNull(.Rows(j2)!METBilledToDate) Then
                        fs_METBilledToDate(intVCount) = CStr(CDec(.Rows(j2)!METBilledToDate))
                    Else
                        fs_METBilledToDate(intVCount) = "0"
                    End If

                    If Not IsDBNull(.Rows(j2)!ExpTaxAmtBilledToDate) Then
                        fs_ExpTaxAmtBilledToDate(intVCount) = CStr(CDec(.Rows(j2)!ExpTaxAmtBilledToDate))
                    Else
                        fs_ExpTaxAmtBilledToDate(intVCount) = "0"
                    End If

                    If Not IsDBNull(.Rows(j2)!RetainagePayAmtToDate) Then
                        fs_RetainagePayAmtToDate(intVCount) = CStr(CDec(.Rows(j2)!RetainagePayAmtToDate))
                    Else
                        fs_RetainagePayAmtToDate(intVCount) = "0"
                    End If

                    ' Retainer, discount, bill and joint start at "0" for every slot. The retainer
                    ' and schedule steps below may set Retainer.
                    fs_Retainer(intVCount) = "0"
                    fs_Discount(intVCount) = "0"
                    fs_Bill(intVCount) = "0"
                    fs_Joint(intVCount) = "0"
                    fs_ClientID(intVCount) = .Rows(j2)!ClientID & ""
                    fs_ParentProject(intVCount) = .Rows(j2)!ParentProject & ""
                    fs_PhaseDescription(intVCount) = .Rows(j2)!PhaseDescription & ""
                    fs_ProjectStatus(intVCount) = .Rows(j2)!ProjectStatus & ""
                    fs_CliConID(intVCount) = .Rows(j2)!CliConID & ""


                    fs_ProjMgr(intVCount) = .Rows(j2)!ProjMgr & ""
                    ' Row records the slot index, so later code can find the slot again.
                    fs_Row(intVCount) = CStr(intVCount)
                    fs_Memo(intVCount) = ""
                    fs_Memo2(intVCount) = ""

                    ' Change Start 20110609
                    If fs_RetPaid(intVCount) - fs_RetApply(intVCount) < 0 Then
                        ' Project retainer still available is RetPaid − RetApply, floored at 0.
                        ' Paid 300 and applied 100 give 200; applied 400 gives 0.
                        fs_RetAvail(intVCount) = "0"
                    Else
                        fs_RetAvail(intVCount) = fs_RetPaid(intVCount) - fs_RetApply(intVCount)
                    End If

                    ' Retainer payments are taken out of AmtPaid and AmtOwed is recomputed. Billed
                    ' 1000 and paid 800, of which 300 was retainer, give AmtPaid 500 and AmtOwed
                    ' 500.
                    If fs_RetPaid(intVCount) <> "0" Then
                        fs_AmtPaid(intVCount) = fs_AmtPaid(intVCount) - fs_RetPaid(intVCount)
                        fs_AmtOwed(intVCount) = fs_AmtBilled(intVCount) - fs_AmtPaid(intVCount)
                    End If
                    ' Change End 20110609
                    fs_AmtNextDue(intVCount) = CDbl(fs_AmtBillable(intVCount)) + CDbl(fs_Exp(intVCount))

                    '----------AUTO Apply Project & Client Level Retainer Funds if Auto apply flag is set
                    If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_AUTOAPPLYRETAINER", "0", False, "") Then
                        If fs_AmtNextDue(intVCount) >= 0 And (CDbl(fs_RetAvail(intVCount)) + CDbl(fs_ClientRetAvail(intVCount)) > 0) Then
                            ' Example: due 500, project pool 200, client pool 400. The project
                            ' pool covers 200, leaving 300 due and Retainer 200. The client pool
                            ' then covers the other 300, leaving it at 100 with Retainer 500 and
                            ' nothing due.
                            If CDbl(fs_AmtNextDue(intVCount)) >= CDbl(fs_RetAvail(intVCount)) Then
                                fs_AmtNextDue(intVCount) = fs_AmtNextDue(intVCount) - fs_RetAvail(intVCount)
                                fs_Retainer(intVCount) = CDbl(fs_RetAvail(intVCount))
                                fs_RetAvail(intVCount) = "0"
                                ' '------------ Do it on client level pool of retainer----------------
                                If CDbl(fs_AmtNextDue(intVCount)) >= CDbl(fs_ClientRetAvail(intVCount)) Then
                                    ' What this slot takes from the client pool is also kept in
                                    ' the session under a key ending in the slot index.
                                    Session("fs_ClientRetApplied" & intVCount) = CStr(CDbl(fs_ClientRetAvail(intVCount)))
                                    fs_AmtNextDue(intVCount) = fs_AmtNextDue(intVCount) - fs_ClientRetAvail(intVCount)
                                    fs_Retainer(intVCount) = CDbl(fs_Retainer(intVCount)) + CDbl(fs_ClientRetAvail(intVCount))
                                    fs_ClientRetAvail(intVCount) = "0"
                                Else
                                    ' The client pool covers the rest of the amount due. The pool
                                    ' keeps the difference and the amount next due drops to 0.
                                    fs_ClientRetAvail(intVCount) = fs_ClientRetAvail(intVCount) - fs_AmtNextDue(intVCount)
                                    fs_ClientRetApplied(intVCount) = CStr(CDbl(fs_AmtNextDue(intVCount)))
                                    Session("fs_ClientRetApplied" & intVCount) = CStr(CDbl(fs_AmtNextDue(intVCount)))
                                    fs_Retainer(intVCount) = CDbl(fs_Retainer(intVCount)) + CDbl(fs_AmtNextDue(intVCount))
                                    fs_AmtNextDue(intVCount) = "0"
                                End If

                            Else
                                ' The project pool alone covers everything. Due 150 and pool 200
                                ' leave pool 50, Retainer 150 and nothing due.
                                fs_RetAvail(intVCount) = fs_RetAvail(intVCount) - fs_AmtNextDue(intVCount)
                                fs_Retainer(intVCount) = CDbl(fs_AmtNextDue(intVCount))
                                fs_AmtNextDue(intVCount) = "0"
                            End If
                        End If

                    End If


                    ' Recurring contract types bill a fixed RecurrAmt in place of the time value.
                    ' The contract type is matched case-insensitively against the three names.
                    If fs_ConType(intVCount) <> "" Then
                        'FORMAT Amount Due for Recurring or recurring with cap
                        Select Case UCase(fs_ConType(intVCount))
                            Case "RECURRING", "RECURRING WITH CAP", "RECURRING + EXPENSE"
                                If Not IsDBNull(.Rows(j2)!RecurrAmt) Then
                                    strParameters = CStr(.Rows(j2)!RecurrAmt)
                                    fs_HasRules(intVCount) = "-1"
                                Else
                                    strParameters = ""
                                End If
                                ' The recurring amount is split into service and tax using the
                                ' time's own tax-to-service ratio. With a recorded service of 1000
                                ' and tax of 50, the ratio is 0.05, so 1100 becomes 1047.62
                                ' service and 52.38 tax. A missing or zero RecurrAmt leaves the
                                ' time-based figures as they are.
                                If strParameters <> "" And strParameters <> "0" Then
                                    If CType(fs_ServiceTaxAmt(intVCount), Decimal) <> 0 Then
                                        decServiceTaxAmount = CType(fs_ServiceTaxAmt(intVCount), Decimal) / CType(fs_ServiceAmt(intVCount), Decimal) 'Service Tax is not equal to zero. Divide the Service Tax Amt by Service Amt.
                                    Else
                                        decServiceTaxAmount = 0                                                       'Service Tax is equal to zero. Make Service Tax amount Zero.
                                    End If
                                    fs_ServiceAmt(intVCount) = CDec(strParameters) / (1 + decServiceTaxAmount)
                                    fs_ServiceTaxAmt(intVCount) = CDec(strParameters) - CDec(fs_ServiceAmt(intVCount))
                                    'Recurring + Expense adds the expenses to the total
                                    If fs_ConType(intVCount).ToUpper = "RECURRING + EXPENSE" Then
                                        ' "Recurring + Expense" bills the recurring amount plus
                                        ' gross expenses, e.g. 1100 + 105 = 1205.
                                        fs_AmtNextDue(intVCount) = CDbl(strParameters) + CDbl(fs_Exp(intVCount))
                                    Else
                                        ' For the other recurring types the recurring amount is
                                        ' the whole bill, expenses included. Expenses are
                                        ' subtracted before the split: 1100 − 105 = 995, which
                                        ' gives 947.62 service and 47.38 tax.
                                        fs_AmtNextDue(intVCount) = strParameters
                                        strParameters = strParameters - fs_Exp(intVCount)
                                        fs_ServiceAmt(intVCount) = CDec(strParameters) / (1 + decServiceTaxAmount)
                                        fs_ServiceTaxAmt(intVCount) = CDec(strParameters) - CDec(fs_ServiceAmt(intVCount))
                                    End If

                                    ' If expenses exceed the recurring amount, the tax turns
                                    ' negative. It is then zeroed, and the whole remainder becomes
                                    ' service.
                                    If CType(fs_ServiceTaxAmt(intVCount), Decimal) < 0 Then
                                        fs_ServiceTaxAmt(intVCount) = "0"
                                        fs_ServiceAmt(intVCount) = CDec(strParameters)
                                    End If


                                    Try
                                        ' WUD becomes the new service divided by the recorded
                                        ' service, e.g. 947.62 / 1000 ≈ 0.9476. It stays 1 when
                                        ' there was no recorded service or either value fails to
                                        ' parse.
                                        If Decimal.Parse(fs_ActualServiceAmt(intVCount), System.Globalization.NumberStyles.Currency) > 0 Then
                                            fs_WUD(intVCount) = CDbl(Decimal.Parse(fs_ServiceAmt(intVCount), System.Globalization.NumberStyles.Currency) / Decimal.Parse(fs_ActualServiceAmt(intVCount), System.Globalization.NumberStyles.Currency)).ToString

                                        Else
                                            fs_WUD(intVCount) = "1"
                                        End If
                                    Catch ex As Exception
                                        fs_WUD(intVCount) = "1"
                                    End Try


                                    fs_ExpMarkup(intVCount) = "1" '------set default value
                                End If
                        End Select
                    End If
                End With

                '---------GET INDICATION IF EXPENSES ARE NORMALLY PART OF CONTRACT - 11/11/2005
                strCommand2 = "SELECT ExpPartofContract FROM Project " & " WHERE ProjectID = '" & fs_ProjID(intVCount) & "'"
                ' Three per-project flags are read with scalar lookups. A value of -1 means set
                ' and is stored as 1; anything else is stored as 0.
                If gf_ExecuteQueryScalar(strCommand2, CType(Session("cnGlobal"), OleDbConnection)) = -1 Then
                    fs_ExpensesPartOfContract(intVCount) = 1
                Else
                    fs_ExpensesPartOfContract(intVCount) = 0
                End If

                '---------GET INDICATION IF Service LINE TAXES ARE APPLICABLE - 15250===========DONE
                strCommand2 = "SELECT MSTNoItemTax from Project where ProjectID = '" & fs_ProjID(intVCount) & "'"
                If gf_ExecuteQueryScalar(strCommand2, CType(Session("cnGlobal"), OleDbConnection)) = -1 Then
                    fs_ExcludeServiceLineTaxes(intVCount) = 1
                Else
                    fs_ExcludeServiceLineTaxes(intVCount) = 0
                End If

                '---------GET INDICATION IF Expense LINE TAXES ARE APPLICABLE - 15250======DONE
                strCommand2 = "SELECT METNoItemTax from Project where ProjectID = '" & fs_ProjID(intVCount) & "'"
                If gf_ExecuteQueryScalar(strCommand2, CType(Session("cnGlobal"), OleDbConnection)) = -1 Then
                    fs_ExcludeExpenseLineTaxes(intVCount) = 1
                Else
                    fs_ExcludeExpenseLineTaxes(intVCount) = 0
                End If
                ' First calculate the retainage amount, need to get its arguments from here
                Dim ServTaxAmt, ExpTaxAmount As Decimal
                ' Records whether a billing schedule matched this project. That decides whether
                ' main taxes are computed inline below or through fp_CalculateFinalMST.
                Dim ProjectHasBillingSchedule As Boolean = False
                fs_BillSched(intVCount) = "0"
                fs_BSDCounter(intVCount) = Nothing
                ' The schedule arrays are scanned for this project. The first match fills the slot
                ' and ends the scan through Exit For.
                If fi_BillSchedCount > 0 Then
                    For i2 = 0 To fi_BillSchedCount - 1
                        If fs_BillSchedProjects(i2) = fs_ProjID(intVCount) Then
                            fs_HasRules(intVCount) = "-1"
                            fs_BillSched(intVCount) = True
                            ' The client pool is first reduced by what earlier scheduled projects
                            ' in this call already took, as tracked in fd_ClientRetainerMinus.
                            fs_ClientRetAvail(intVCount) = fs_ClientRetAvail(intVCount) - fd_ClientRetainerMinus
                            ' If the schedule's retainer exceeds both pools together, only what is
                            ' available is applied and the shortfall goes back into the amount
                            ' due. Example: schedule retainer 300, pools 100 + 150. Retainer
                            ' becomes 250 and the amount due is the schedule amount plus 50.
                            If Convert.ToDecimal(fs_bsRetainer(i2)) > Convert.ToDecimal(fs_RetAvail(intVCount)) + Convert.ToDecimal(fs_ClientRetAvail(intVCount)) Then
                                fs_Retainer(intVCount) = (Convert.ToDecimal(fs_RetAvail(intVCount)) + Convert.ToDecimal(fs_ClientRetAvail(intVCount))).ToString
                                fs_AmtNextDue(intVCount) = Convert.ToString(Convert.ToDecimal(fs_BillSchedAmount(i2)) + (Convert.ToDecimal(fs_bsRetainer(i2)) - Convert.ToDecimal(fs_Retainer(intVCount))))
                            Else
                                ' Otherwise the full schedule retainer is applied. It is counted
                                ' as client retainer used, and fd_ClientRetainerMinus grows by it
                                ' so that later projects see a smaller client pool.
                                fs_Retainer(intVCount) = fs_bsRetainer(i2)
                                fs_ClientRetApplied(intVCount) = fs_Retainer(intVCount)
                                fd_ClientRetainerMinus = fd_ClientRetainerMinus + fs_ClientRetApplied(intVCount)
                                fs_AmtNextDue(intVCount) = fs_BillSchedAmount(i2)
                            End If

                            fs_BSDCounter(intVCount) = fs_BSDCounterReal(i2)
                            fs_Memo(intVCount) = fs_BSDNotes(i2)
                            ' When the schedule line already includes expenses, the amount due is
                            ' left alone; otherwise gross expenses are added to it.
                            If fi_BSDInclExp(i2) = True Then      '---if expense allowed then AmtNextDue should not include expenses
                            Else : fs_AmtNextDue(intVCount) = CDbl(fs_AmtNextDue(intVCount)) + CDbl(fs_Exp(intVCount))     '---if expesne not allowed then add expenses to AmtNext due
                            End If
                            ' When the schedule line excludes extra work, the project's locked,
                            ' posted extra-work time in the date range is summed with tax, rounded
                            ' to 2 places per row, and added to the amount due if positive.
                            If fi_BSDInclExtra(i2) = True Then      '---if extra allowed then 
                            Else        '20110623
                                strCommand2 = "SELECT SUM(ROUND((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*(1+(((TimeEntry.tetax1)+ "
                                strCommand2 = strCommand2 + "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100))," & 2 & ")) AS AmtXtraBillable FROM TimeEntry "
                                Select Case UCase(Session("gs_DataProvider"))
                                    Case "SQL"
                                        strCommand2 = strCommand2 + "WHERE (((TimeEntry.TEBillStatus)='L') AND ((TimeEntry.BRID)='{" & Session("BR_SessionGUID").ToString & "}') AND ((TimeEntry.TEBill)=-1) " & " AND ((TimeEntry.TEXtraWork)=-1) AND "
                                    Case Else
                                        strCommand2 = strCommand2 + "WHERE (((TimeEntry.TEBillStatus)='L') AND ((TimeEntry.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}}) AND ((TimeEntry.TEBill)=-1) " & " AND ((TimeEntry.TEXtraWork)=-1) AND "
                                End Select
                                Select Case UCase(Session("gs_DataProvider"))
                                    Case "SQL"
                                        strCommand2 = strCommand2 & "((TimeEntry.TEDate) Between '" & tmpDateFrom & "' And '" & tmpDateTo & "') AND "
                                    Case Else
                                        strCommand2 = strCommand2 & "((TimeEntry.TEDate) Between #" & tmpDateFrom & "# And #" & tmpDateTo & "#) AND "
                                End Select

                                strCommand2 = strCommand2 & " TimeEntry.ProjectID = '" & fs_ProjID(intVCount) & "' "

                                Select Case UCase(Session("gs_DataProvider"))
                                    Case "SQL"
                                        strCommand2 += " AND ((TimeEntry.TEPosted)=-1)) "
                                    Case Else
                                        strCommand2 += " AND ((TimeEntry.TEPosted)=-1)) "
                                End Select
                                Dim strResult As String
                                strResult = gf_ExecuteQueryScalar(strCommand2, CType(Session("cnGlobal"), OleDbConnection))
                                If strResult = "" Then strResult = "0"
                                If CType(strResult, Double) > 0 Then
                                    fs_AmtNextDue(intVCount) = fs_AmtNextDue(intVCount) + CDbl(strResult)
                                End If
                            End If

                            ' Extra1 rebuilds the pre-retainer service total: amount due −
                            ' expenses + retainer. Extra2 is the time's tax-to-service ratio, or 0
                            ' when there is no service.
                            Extra1 = fs_AmtNextDue(intVCount) - fs_Exp(intVCount) + fs_Retainer(intVCount)        'get amount next due which will be used to calculate mark up.
                            '------------- REDISTRIBUTE AMOUNT next Do
                            If CType(fs_ServiceAmt(intVCount), Double) <> 0 Then        ' If not equal to zero then divide by Service Amt
                                Extra2 = CType(fs_ServiceTaxAmt(intVCount), Double) / CType(fs_ServiceAmt(intVCount), Double)       'Mark up, just used to divide the service amount based on this markup
                            Else
                                Extra2 = 0                      'Serivice amount is zero then return zero
                            End If
                            ' Extra1 is split with the same ratio as the recorded time. Extra1
                            ' 1050 at ratio 0.05 gives tax 1050 − 1000 = 50 and service 1000.
                            ' Negative tax is clamped to 0, so the whole amount becomes service.
                            fs_ServiceTaxAmt(intVCount) = CStr(Extra1 - Extra1 / (1 + Extra2))    'New tax Amount for Service

                            If CType(fs_ServiceTaxAmt(intVCount), Decimal) < 0 Then     'Set the tax amount to be zero if it goes less than 0
                                fs_ServiceTaxAmt(intVCount) = "0"
                            End If
                            fs_ServiceAmt(intVCount) = CStr(Extra1 - CType(fs_ServiceTaxAmt(intVCount), Double))       'New Service Amount

                            ' WUD is recomputed as the new service over the recorded service, or 1
                            ' when nothing was recorded.
                            If Decimal.Parse(fs_ActualServiceAmt(intVCount), System.Globalization.NumberStyles.Currency) > 0 Then
                                fs_WUD(intVCount) = CDbl(Decimal.Parse(fs_ServiceAmt(intVCount), System.Globalization.NumberStyles.Currency) / Decimal.Parse(fs_ActualServiceAmt(intVCount), System.Globalization.NumberStyles.Currency)).ToString
                            Else
                                fs_WUD(intVCount) = "1"
                            End If
                            fs_ExpMarkup(intVCount) = "1"

                            ' Main service tax is charged on service alone when line taxes are
                            ' excluded, and on service plus line tax otherwise. At 10% with
                            ' service 1000 and tax 50, that is 100 versus 105.
                            If fs_ExcludeServiceLineTaxes(intVCount) Then
                                fs_MainServiceTaxAmt(intVCount) = fs_ServiceAmt(intVCount) * fs_MainServiceTax(intVCount) / 100
                            Else
                                fs_MainServiceTaxAmt(intVCount) = (CDbl(fs_ServiceTaxAmt(intVCount)) + CDbl(fs_ServiceAmt(intVCount))) * (fs_MainServiceTax(intVCount) / 100)

                            End If

                            If fs_MainExpenseTaxAmt(intVCount) Is Nothing Then fs_MainExpenseTaxAmt(intVCount) = 0
                            ' Main expense tax follows the same rule on net expenses or on net
                            ' expenses plus expense tax.
                            If fs_ExcludeExpenseLineTaxes(intVCount) = "1" Then
                                fs_MainExpenseTaxAmt(intVCount) = CDec(CType(fs_MainExpenseTax(intVCount), Double) / 100 * fs_ExpAmt(intVCount))
                            Else
                                fs_MainExpenseTaxAmt(intVCount) = CDec(CType(fs_MainExpenseTax(intVCount), Double) / 100 * (CType(fs_ExpAmt(intVCount), Decimal) + CType(fs_ExpTaxAmt(intVCount), Decimal)))
                            End If


                            ' Each main tax is rounded by formatting it as currency to
                            ' gs_DecimalPlacesForAmounts places and parsing it back. For example,
                            ' 105.456 at 2 places becomes 105.46.
                            fs_MainServiceTaxAmt(intVCount) = Double.Parse(FormatCurrency(fs_MainServiceTaxAmt(intVCount), mdlGProc.gs_DecimalPlacesForAmounts), System.Globalization.NumberStyles.Currency)
                            fs_MainExpenseTaxAmt(intVCount) = Double.Parse(FormatCurrency(fs_MainExpenseTaxAmt(intVCount), mdlGProc.gs_DecimalPlacesForAmounts), System.Globalization.NumberStyles.Currency)
                            ' Both main taxes are added on top of the scheduled amount due.
                            fs_AmtNextDue(intVCount) = CDbl(fs_AmtNextDue(intVCount)) + CDbl(fs_MainServiceTaxAmt(intVCount)) + CDbl(fs_MainExpenseTaxAmt(intVCount))


                            ProjectHasBillingSchedule = True


                            Exit For
                        End If
                    Next
                End If

                ' Only the contract types "Cost + Fixed Fee" and "Cost + Percentage", matched with
                ' exact case, get a fixed-fee calculation. Every other type has its fixed fee set
                ' to "0".
                If fs_ConType(intVCount) = "Cost + Fixed Fee" Or fs_ConType(intVCount) = "Cost + Percentage" Then
                    ' 1/4/2012 fixed fee % similar to cost+fixed fee and cost+percetage 

                    '------------- CALCUATE RETAINER AMOUNTS------------------
                    strCommand2 = "SELECT FixedFee FROM Project WHERE ProjectID = '" & fs_ProjID(intVCount) & "'"
                    ' fp_calculateFixedFee runs after this project's fixed fee and fixed fee
                    ' billed to date are filled in.
                    fs_ProjectFixedFee(intVCount) = gf_ExecuteQueryScalar(strCommand2, CType(Session("cnGlobal"), OleDbConnection))
                    If dsNew2.Tables!PTran.Rows.Count <> 0 Then
                        ' FixedFeeToDate is read from this project's own PTran row, or "0" if that
                        ' row has no value.
                        drBill2 = dsNew2.Tables!PTran.Select("ProjID = '" & strProjId.Replace("'", "''") & "'")
                        If drBill2.Length > 0 Then
                            If Not IsDBNull(drBill2(0)!FixedFeeToDate) Then
                                fs_fixedFeeToDate(intVCount) = drBill2(0)!FixedFeeToDate
                            Else
                                fs_fixedFeeToDate(intVCount) = "0"
                            End If
                        Else
                            fs_fixedFeeToDate(intVCount) = "0"
                        End If
                    End If
                    '-----------Calculate Fixed Fee / retainage
                    fp_calculateFixedFee(intVCount)

                Else
                    fs_fixedFee(intVCount) = "0"
                End If

                ' The cap and the retainage billed to date are stored before fp_calculateRetainage
                ' runs further down.
                strCommand2 = "SELECT MaxRetainageAmt FROM Project WHERE ProjectID = '" & fs_ProjID(intVCount) & "'"
                fs_MaxRetainageAmt(intVCount) = gf_ExecuteQueryScalar(strCommand2, CType(Session("cnGlobal"), OleDbConnection))

                If dsNew2.Tables!PTran.Rows.Count <> 0 Then
                    drBill2 = dsNew2.Tables!PTran.Select("ProjID = '" & strProjId.Replace("'", "''") & "'")
                    If drBill2.Length > 0 Then
                        If Not IsDBNull(drBill2(0)!RetainageAmountToDate) Then
                            fs_retainageTillDate(intVCount) = drBill2(0)!RetainageAmountToDate
                        Else
                            fs_retainageTillDate(intVCount) = "0"
                        End If
                    Else
                        fs_retainageTillDate(intVCount) = "0"
                    End If
                End If

                '--------------- Calculate Tax Amounts------------------------
                '-----------------------------------------------
                'If MainServiceTax and MainLaborTax tax defined then write over Service and Expense Tax Amounts
                If Not ProjectHasBillingSchedule Then
                    ' Projects without a schedule compute main taxes here. The rate applies to net
                    ' amounts when line taxes are excluded and to gross amounts otherwise. Values
                    ' under a cent become 0, both are rounded to the configured places, and both
                    ' are added to the amount due. At 10% on service 1000 with tax 50, that adds
                    ' 105, or 100 when service-line taxes are excluded.
                    ServTaxAmt = CDec(fs_ServiceAmt(intVCount)) + CDec(fs_ServiceTaxAmt(intVCount))
                    ExpTaxAmount = CDec(fs_ExpAmt(intVCount)) + CDec(fs_ExpTaxAmt(intVCount))
                    If fs_ExcludeServiceLineTaxes(intVCount) = "1" Then
                        strFinalMSTValue = CDec(CType(fs_MainServiceTax(intVCount), Double) / 100 * fs_ServiceAmt(intVCount))
                    Else
                        strFinalMSTValue = CDec(CType(fs_MainServiceTax(intVCount), Double) / 100 * ServTaxAmt)
                    End If
                    If fs_ExcludeExpenseLineTaxes(intVCount) = "1" Then
                        strFinalMETValue = CDec(CType(fs_MainExpenseTax(intVCount), Double) / 100 * fs_ExpAmt(intVCount))
                    Else
                        strFinalMETValue = CDec(CType(fs_MainExpenseTax(intVCount), Double) / 100 * ExpTaxAmount)
                    End If
                    If Math.Abs(CDbl(strFinalMSTValue)) < 0.01 Then strFinalMSTValue = "0"
                    If Math.Abs(CDbl(strFinalMETValue)) < 0.01 Then strFinalMETValue = "0"
                    strFinalMSTValue = Double.Parse(FormatCurrency(strFinalMSTValue, mdlGProc.gs_DecimalPlacesForAmounts), System.Globalization.NumberStyles.Currency)
                    strFinalMETValue = Double.Parse(FormatCurrency(strFinalMETValue, mdlGProc.gs_DecimalPlacesForAmounts), System.Globalization.NumberStyles.Currency)
                    fs_AmtNextDue(intVCount) = CDec(fs_AmtNextDue(intVCount)) + CDec(strFinalMSTValue) + CDec(strFinalMETValue)
                    fs_MainServiceTaxAmt(intVCount) = Double.Parse(FormatCurrency(strFinalMSTValue, mdlGProc.gs_DecimalPlacesForAmounts), System.Globalization.NumberStyles.Currency)
                    fs_MainExpenseTaxAmt(intVCount) = Double.Parse(FormatCurrency(strFinalMETValue, mdlGProc.gs_DecimalPlacesForAmounts), System.Globalization.NumberStyles.Currency)
                Else
                    ' Scheduled projects already added main taxes inside the schedule scan and go
                    ' through fp_CalculateFinalMST instead.
                    fp_CalculateFinalMST(intVCount)
                End If

                ' Retainage is calculated after the amount due and the taxes are settled for this
                ' slot.
                fp_calculateRetainage(intVCount)

                ' Extra and net amounts under a cent in magnitude are cleared to "0".
                If Math.Abs(CDbl(fs_ExtraAmount(intVCount))) < 0.01 Then
                    fs_ExtraAmount(intVCount) = "0"
                End If

                If Math.Abs(CDbl(Me.fs_ExtraAmountBilledToDate(intVCount))) < 0.01 Then
                    Me.fs_ExtraAmountBilledToDate(intVCount) = "0"
                End If


                If Math.Abs(CDbl(Me.fs_ServiceAmt(intVCount))) < 0.01 Then Me.fs_ServiceAmt(intVCount) = "0"
                If Math.Abs(CDbl(Me.fs_ExpAmt(intVCount))) < 0.01 Then Me.fs_ExpAmt(intVCount) = "0"
                If Math.Abs(CDbl(Me.fs_ServiceTaxAmt(intVCount))) < 0.01 Then Me.fs_ServiceTaxAmt(intVCount) = "0"
                If Math.Abs(CDbl(Me.fs_ExpTaxAmt(intVCount))) < 0.01 Then Me.fs_ExpTaxAmt(intVCount) = "0"

                ' The invoice date for each kept slot is today's date in short form.
                fs_InvDate(intVCount) = Format(Now, "Short Date")


                If Math.Abs(CDbl(Me.fs_ExtraTaxAmount(intVCount))) < 0.01 Then Me.fs_ExtraTaxAmount(intVCount) = "0"
                If Math.Abs(CDbl(Me.fs_ExtraExpAmount(intVCount))) < 0.01 Then Me.fs_ExtraExpAmount(intVCount) = "0"
                If Math.Abs(CDbl(Me.fs_ExtraExpTaxAmount(intVCount))) < 0.01 Then Me.fs_ExtraExpTaxAmount(intVCount) = "0"

                If Math.Abs(CDbl(Me.fs_ExtraTaxAmtBilledToDate(intVCount))) < 0.01 Then Me.fs_ExtraTaxAmtBilledToDate(intVCount) = "0"
                If Math.Abs(CDbl(Me.fs_ExtraExpAmountBilledToDate(intVCount))) < 0.01 Then Me.fs_ExtraExpAmountBilledToDate(intVCount) = "0"
                If Math.Abs(CDbl(Me.fs_ExtraExpTaxAmtBilledToDate(intVCount))) < 0.01 Then Me.fs_ExtraExpTaxAmtBilledToDate(intVCount) = "0"

                ' The slot's two main tax amounts and its amount next due are passed together to
                ' subApplyTaxCeiling after all of them are final.
                subApplyTaxCeiling(Me.fs_MainServiceTaxAmt(intVCount), Me.fs_MainExpenseTaxAmt(intVCount), Me.fs_AmtNextDue(intVCount))
                'If Billing on Billing Schedule only Then recalculate percentages----------


                If blnUsePercent And Not CBool(Convert.ToInt16(fs_HasRules(intVCount).Trim)) Then
                    ' Percentage display applies only to slots with no recurring amount or
                    ' schedule rules. A HasRules value of "0" converts to False, so the test
                    ' passes.
                    PrintAmtPercent(intVCount)
                End If

                ' The amount due at this point is the value tested against the minimum bill
                ' amount. A slot below that minimum is dropped unless it has rules or its
                ' project's SelectionFlag is -1.
                Dim strDBRAtothisPoint As String
                strDBRAtothisPoint = fs_AmtNextDue(intVCount)
                'Check if the Amount Next Due is less than minimum bill amount (gsMinimumBillAmount), if so do not bill invoice Except If Schedule Indicates Bill All at once

                If Convert.ToDecimal(fs_AmtNextDue(intVCount)) < Decimal.Parse(CStr(ViewState("GSMinimumBillAmount")), System.Globalization.NumberStyles.Currency) And Not fs_HasRules(intVCount).Trim = "-1" And Not selectionFlagValue = -1 Then
                    '---------------Delete Project from Listing
                    fs_Grp(intVCount) = ""
                    ' Dropping a slot blanks every array entry it filled, so the next project that
                    ' claims this index starts clean.
                    fs_ProjID(intVCount) = ""
                    fs_Description(intVCount) = ""
                    fs_ConType(intVCount) = ""
                    fs_ConAmt(intVCount) = ""
                    fs_DueDate(intVCount) = ""
                    fs_VenServiceAmt(intVCount) = ""
                    fs_VenServiceTaxAmt(intVCount) = ""
                    fs_VenExpAmt(intVCount) = ""
                    fs_VenExpTaxAmt(intVCount) = ""
                    fs_HasRules(intVCount) = ""
                    fs_WUD(intVCount) = ""
                    fs_ExpMarkup(intVCount) = ""
                    fs_AmtBilled(intVCount) = ""
                    fs_AmtPaid(intVCount) = ""
                    fs_AmtOwed(intVCount) = ""
                    fs_Hrs(intVCount) = ""
                    fs_AmtBillable(intVCount) = ""
                    fs_Exp(intVCount) = ""
                    fs_Retainer(intVCount) = ""
                    fs_Discount(intVCount) = ""
                    fs_AmtNextDue(intVCount) = ""
                    fs_Bill(intVCount) = ""
                    fs_Joint(intVCount) = ""
                    fs_ClientID(intVCount) = ""
                    fs_ParentProject(intVCount) = ""
                    fs_PhaseDescription(intVCount) = ""
                    fs_ProjectStatus(intVCount) = ""
                    fs_ProjMgr(intVCount) = ""
                    fs_Row(intVCount) = ""
                    fs_BillSched(intVCount) = ""
                    fs_BSDCounter(intVCount) = Nothing
                    fs_Memo(intVCount) = ""
                    fs_Memo2(intVCount) = ""
                    fs_RetPaid(intVCount) = ""
                    fs_RetApply(intVCount) = ""
                    fs_RetAvail(intVCount) = ""
                    fs_ClientRetAvail(intVCount) = ""
                    fs_ExtraAmount(intVCount) = ""
                    fs_ExtraAmountBilledToDate(intVCount) = ""
                    fs_ServiceAmt(intVCount) = ""
                    fs_ExpAmt(intVCount) = ""
                    fs_ServiceTaxAmt(intVCount) = ""
                    fs_ExpTaxAmt(intVCount) = ""
                    fs_ProjJointFlag(intVCount) = Nothing
                    fs_InvDate(intVCount) = ""
                    fs_CliConID(intVCount) = ""
                    fs_MainServiceTax(intVCount) = ""
                    fs_MainExpenseTax(intVCount) = ""
                    fs_MainServiceTaxAmt(intVCount) = ""
                    fs_MainExpenseTaxAmt(intVCount) = ""
                    fs_PercentComplete(intVCount) = ""
                    fs_ServiceAmtBilledtoDate(intVCount) = ""
                    fs_ServiceTaxAmtBilledtoDate(intVCount) = ""
                    fs_MSTBilledToDate(intVCount) = ""
                    fs_METBilledToDate(intVCount) = ""
                    fs_ExpAmtBilledtoDate(intVCount) = ""
                    fs_ExpTaxAmtBilledToDate(intVCount) = ""
                    fs_USEDWUD(intVCount) = ""
                    fs_RetainageAmt(intVCount) = ""
                    fs_retainageTillDate(intVCount) = ""
                    fs_MaxRetainageAmt(intVCount) = ""
                    fs_fixedFee(intVCount) = "0"
                    fs_fixedFeeToDate(intVCount) = ""
                    fs_ProjectFixedFee(intVCount) = ""

                    fs_ExcludeServiceLineTaxes(intVCount) = ""
                    fs_ExcludeExpenseLineTaxes(intVCount) = ""
                    fs_ExpensesPartOfContract(intVCount) = ""
                    fs_SkipCustomInvoiceUpdate(intVCount) = ""
                    fs_RetainagePayAmtToDate(intVCount) = ""
                    fs_ExtraTaxAmount(intVCount) = ""
                    fs_ExtraExpAmount(intVCount) = ""
                    fs_ExtraExpTaxAmount(intVCount) = ""
                    fs_ExtraTaxAmtBilledToDate(intVCount) = ""
                    fs_ExtraExpAmountBilledToDate(intVCount) = ""
                    fs_ExtraExpTaxAmtBilledToDate(intVCount) = ""
                    ' Moving intVCount back lets the next project reuse this slot, keeping the
                    ' kept slots contiguous from 0.
                    intVCount = intVCount - 1
                Else
                    ' The kept slot is added to the review through fp_AddData.
                    fp_AddData(intVCount, False)
                End If
' Skipped projects jump here, leaving intVCount unchanged.
NextProject:
            Next
            '----------- Finished Loading Billing Accruals

        Catch ex As Exception

        Finally
            ' Whether the loop finishes or an exception ends it early, the Catch takes no action
            ' and the command, adapter and DataSet are disposed. Slots filled before the exception
            ' keep their values.
            cmdTmp2.Dispose()
            daNew2.Dispose()
            dsNew2.Dispose()
        End Try

    End Sub
#End Region

End Class
