' Works out the figures on the vendor summary tab from TimeExpense and PurchaseOrder rows for the
' vendor in txtEmpID. A first aggregate query splits cost (hours times cost rate) into time and
' expense entries, each with or without a vendor bill, and supplies the project count that the
' averages divide by. A second query splits amount and cost into billed and unbilled and feeds the
' profit labels, and a scalar query counts purchase orders. SQL text is written in Access IIF
' syntax when Session("gs_DataProvider") is JET and in CASE WHEN syntax otherwise, optionally
' limited to the dates in txtStartDate and txtEndDate. All queries run on the connection in
' Session("cnGlobal").
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Partial Public Class Vendor_VendorEdit
    Inherits System.Web.UI.Page


#Region " Web Form Designer Generated Code "

#End Region



#Region "Summary Tab Functions"

    ''' <summary>
    ''' Any exception stops the remaining steps, so labels set before the failure keep their new
    ''' values and later ones keep their old ones.
    ''' </summary>
    Private Sub fp_RefreshVendorTotals()
        ' This is declared outside the Try so the Finally block can close whichever reader is open
        ' when an error is thrown.
        Dim lrdr_Temp As OleDbDataReader = Nothing
        Try
            Dim ld_StartDate As Date
            Dim ld_EndDate As Date
            Dim lb_UseDateRange As Boolean
            ' One command serves both aggregate queries. Its type and connection are set once, and
            ' only the text changes later.
            Dim lcmd_Temp As New OleDbCommand
            '-- Project Numbers
            Dim ldbl_NumProjects As Double = 0
            Dim ldbl_UnBilledAmt As Double
            Dim ldbl_UnBilledCost As Double
            Dim ldbl_BilledAmt As Double
            Dim ldbl_BilledCost As Double
            Dim ldbl_TEExp As Double
            Dim ldbl_ELExp As Double
            Dim ldbl_FEExp As Double
            Dim ldblTEExp_Avg As Double
            Dim ldblELExp_Avg As Double
            Dim ldblFEExp_Avg As Double
            Dim ldblExp_Total As Double
            Dim ldblExp_Avg1 As Double
            Dim ldblRev_Total1 As Double
            Dim ldblRevAvg_1 As Double
            Dim ldblCGS_Total1 As Double
            Dim ldblCGS_Avg1 As Double
            Dim ldblGP_Total1 As Double
            Dim ldblGP_Avg1 As Double
            Dim ldblGPPct_Avg1 As Double
            Dim ldblRev_Total2 As Double
            Dim ldblCGS_Total2 As Double
            Dim ldblGP_Total2 As Double
            Dim ldblRevAvg_2 As Double
            Dim ldblCGSAvg_2 As Double
            Dim ldblGPAvg_2 As Double
            Dim ldblGPPct_Avg2 As Double
            Dim ldblProjectBudget As Double
            Dim ldblProjectExpenseBudget As Double

            Dim ldblVBTIME As Double
            Dim ldblVBEXPENSES As Double
            Dim ldblVBAVGTIME As Double
            Dim ldblVBAVGEXPENSES As Double
            Dim ldblOTHERTIME As Double
            Dim ldblOTHEREXPENSES As Double
            Dim ldblOTHERAVGTIME As Double
            Dim ldblOTHERAVGEXPENSES As Double
            Dim lstrFrom As String
            Dim ldblPO As Double
            Dim lstrEmpID As String


            ldblVBTIME = 0
            ldblVBEXPENSES = 0
            ldblOTHERTIME = 0
            ldblOTHEREXPENSES = 0
            ldblVBAVGTIME = 0
            ldblVBAVGEXPENSES = 0
            ldblOTHERAVGTIME = 0
            ldblOTHERAVGEXPENSES = 0

            ldbl_TEExp = 0
            ldbl_ELExp = 0
            ldbl_FEExp = 0
            ldblTEExp_Avg = 0
            ldblELExp_Avg = 0
            ldblFEExp_Avg = 0
            ldblExp_Total = 0
            ldblExp_Avg1 = 0
            ldblRev_Total1 = 0
            ldblRevAvg_1 = 0
            ldblCGS_Total1 = 0
            ldblCGS_Avg1 = 0
            ldblGP_Total1 = 0
            ldblGP_Avg1 = 0
            ldblGPPct_Avg1 = 0
            ldblRev_Total2 = 0
            ldblCGS_Total2 = 0
            ldblGP_Total2 = 0
            ldblRevAvg_2 = 0
            ldblCGSAvg_2 = 0
            ldblGPAvg_2 = 0
            ldblGPPct_Avg2 = 0
            ldblProjectBudget = 0
            ldblProjectExpenseBudget = 0

            ' Any shortcut other than All Dates, in any letter case, uses the two date boxes. Text
            ' that CDate cannot read throws and ends up in the Catch.
            If Me.cmbDateShortCuts.Text.ToUpper <> "ALL DATES" Then
                ld_StartDate = CDate(Me.txtStartDate.Text)
                ld_EndDate = (CDate(Me.txtEndDate.Text))
                lb_UseDateRange = True
            End If

            ' Doubling single quotes keeps the ID inside its quoted literal, e.g. AB'C becomes
            ' AB''C.
            lstrEmpID = Me.txtEmpID.Text.Trim.Replace("'", "''")

            '-- Calculate Project Numbers (Billed & Unbilled)
            lstrFrom = lstrFrom & "SUM(IIF(NOT ISNULL (VendorBillID) AND DataTbl='TE',TEHours*TECostRate,0)) AS [VENDORBILLTIME],"
            lstrFrom = lstrFrom & "SUM(IIF(NOT ISNULL (VendorBillID)AND DataTbl='EL',TEHours*TECostRate,0)) AS [VENDORBILLEXPENSES],"
            lstrFrom = lstrFrom & "SUM(IIF(ISNULL (VendorBillID) AND DataTbl='TE',TEHours*TECostRate,0)) AS [VENDOROTHERTIME],"
            lstrFrom = lstrFrom & "SUM(IIF(ISNULL (VendorBillID) AND DataTbl='EL',TEHours*TECostRate,0)) AS [VENDOROTHEREXPENSES] "
            lstrFrom = lstrFrom & "FROM TimeExpense "
            lstrFrom = lstrFrom & "WHERE EmployeeID='" & lstrEmpID & "' "


            '-- Calculate Project Numbers (Billed & Unbilled)
            lstrFrom = lstrFrom & "COUNT(DISTINCT ProjectID) AS [NUMBEROFPROJECTS],"
            lstrFrom = lstrFrom & "SUM(CASE WHEN VendorBillID IS NOT NULL AND DataTbl='TE' THEN TEHours*TECostRate ELSE 0 END) AS [VENDORBILLTIME],"
            lstrFrom = lstrFrom & "SUM(CASE WHEN VendorBillID IS NOT NULL AND DataTbl='EL'THEN TEHours*TECostRate ELSE 0 END) AS [VENDORBILLEXPENSES],"
            lstrFrom = lstrFrom & "SUM(CASE WHEN VendorBillID IS NULL  AND DataTbl='TE'THEN TEHours*TECostRate ELSE 0 END) AS [VENDOROTHERTIME],"
            lstrFrom = lstrFrom & "SUM(CASE WHEN VendorBillID IS NULL AND DataTbl='EL'THEN TEHours*TECostRate ELSE 0 END) AS [VENDOROTHEREXPENSES] "
            lstrFrom = lstrFrom & "FROM TimeExpense "
            lstrFrom = lstrFrom & "WHERE EmployeeID='" & lstrEmpID & "' "

            lstrFrom = "SELECT "

            ' Access SQL has no COUNT(DISTINCT), so the JET text leaves out NUMBEROFPROJECTS and
            ' the count is fetched separately while reading. Each SUM picks rows by whether
            ' VendorBillID is set and whether DataTbl is TE or EL.
            If Session("gs_DataProvider").ToUpper = "JET" Then  '  Access
                '-- Calculate Project Numbers (Billed & Unbilled)
                lstrFrom = lstrFrom & "SUM(IIF(NOT ISNULL (VendorBillID) AND DataTbl='TE',TEHours*TECostRate,0)) AS [VENDORBILLTIME],"
                lstrFrom = lstrFrom & "SUM(IIF(NOT ISNULL (VendorBillID)AND DataTbl='EL',TEHours*TECostRate,0)) AS [VENDORBILLEXPENSES],"
                lstrFrom = lstrFrom & "SUM(IIF(ISNULL (VendorBillID) AND DataTbl='TE',TEHours*TECostRate,0)) AS [VENDOROTHERTIME],"
                lstrFrom = lstrFrom & "SUM(IIF(ISNULL (VendorBillID) AND DataTbl='EL',TEHours*TECostRate,0)) AS [VENDOROTHEREXPENSES] "
                lstrFrom = lstrFrom & "FROM TimeExpense "
                lstrFrom = lstrFrom & "WHERE EmployeeID='" & lstrEmpID & "' "
            Else  '  SQL
                '-- Calculate Project Numbers (Billed & Unbilled)
                lstrFrom = lstrFrom & "COUNT(DISTINCT ProjectID) AS [NUMBEROFPROJECTS],"
                lstrFrom = lstrFrom & "SUM(CASE WHEN VendorBillID IS NOT NULL AND DataTbl='TE' THEN TEHours*TECostRate ELSE 0 END) AS [VENDORBILLTIME],"
                lstrFrom = lstrFrom & "SUM(CASE WHEN VendorBillID IS NOT NULL AND DataTbl='EL'THEN TEHours*TECostRate ELSE 0 END) AS [VENDORBILLEXPENSES],"
                lstrFrom = lstrFrom & "SUM(CASE WHEN VendorBillID IS NULL  AND DataTbl='TE'THEN TEHours*TECostRate ELSE 0 END) AS [VENDOROTHERTIME],"
                lstrFrom = lstrFrom & "SUM(CASE WHEN VendorBillID IS NULL AND DataTbl='EL'THEN TEHours*TECostRate ELSE 0 END) AS [VENDOROTHEREXPENSES] "

                lstrFrom = lstrFrom & "FROM TimeExpense "
                lstrFrom = lstrFrom & "WHERE EmployeeID='" & lstrEmpID & "' "
            End If

            If (lb_UseDateRange = True) Then
                ' Only a provider of SQL gets quoted date literals; every other value, JET
                ' included, gets #-delimited ones. Both bounds are inclusive.
                If Session("gs_DataProvider").ToUpper = "SQL" Then
                    lstrFrom = lstrFrom & "AND TimeExpense.TEDate >= '" & MakeUSDATE(CDate(Me.txtStartDate.Text), False) & "' AND TimeExpense.TEDate <='" & MakeUSDATE(CDate(Me.txtEndDate.Text), False) & "'"
                Else
                    lstrFrom = lstrFrom & "AND TimeExpense.TEDate >= #" & MakeUSDATE(CDate(Me.txtStartDate.Text), False) & "# AND TimeExpense.TEDate <=#" & MakeUSDATE(CDate(Me.txtEndDate.Text), False) & "#"

                End If

            End If

            With lcmd_Temp
                .CommandText = lstrFrom
                .CommandType = CommandType.Text
                ' CType throws here if the session entry is not an OleDbConnection.
                .Connection = CType(Session("cnGlobal"), OleDbConnection)
            End With  '  lcmd_Temp


            lrdr_Temp = lcmd_Temp.ExecuteReader

            With lrdr_Temp
                ' An aggregate without GROUP BY returns exactly one row. With no matching entries
                ' its SUMs are NULL, and the DBNull tests leave those totals at zero.
                Do While .Read
                    If Session("gs_DataProvider").ToUpper <> "JET" Then
                        If .Item("NUMBEROFPROJECTS") IsNot DBNull.Value Then
                            ldbl_NumProjects = CDbl(lrdr_Temp.Item("NUMBEROFPROJECTS"))
                        End If
                    Else
                        '-- Calculate the total # of Projects that have had at least one entry
                        Dim lstrDateFilter As String = ""
                        If lb_UseDateRange = True Then
                            lstrDateFilter = " AND TEDate >= #" & MakeUSDATE(ld_StartDate, False) & "# AND TEDate <=#" & MakeUSDATE(ld_EndDate, False) & "#"
                        End If
                        ' This counts distinct projects through a nested DISTINCT query, with the
                        ' same vendor and date filter as the main query, e.g. entries on projects
                        ' A, A, B, C, C give 3.
                        ldbl_NumProjects = gf_ExecuteQueryScalar("SELECT  COUNT(*) FROM  (SELECT DISTINCT(ProjectID) FROM TimeExpense WHERE EmployeeID='" & lstrEmpID & "'" & lstrDateFilter & ")", CType(Session("cnGlobal"), OleDbConnection))
                    End If

                    If .Item("VENDORBILLTIME") IsNot DBNull.Value Then
                        ldblVBTIME = CDbl(lrdr_Temp.Item("VENDORBILLTIME"))
                    End If
                    If .Item("VENDORBILLEXPENSES") IsNot DBNull.Value Then
                        ldblVBEXPENSES = CDbl(lrdr_Temp.Item("VENDORBILLEXPENSES"))
                    End If

                    If .Item("VENDOROTHERTIME") IsNot DBNull.Value Then
                        ldblOTHERTIME = CDbl(lrdr_Temp.Item("VENDOROTHERTIME"))
                    End If
                    If .Item("VENDOROTHEREXPENSES") IsNot DBNull.Value Then
                        ldblOTHEREXPENSES = CDbl(lrdr_Temp.Item("VENDOROTHEREXPENSES"))
                    End If

                Loop
                ' The reader must be closed before lcmd_Temp runs again for the billed query.
                .Close()
            End With

            Me.txtTotalVendorProjects.Text = ldbl_NumProjects

            Me.lblVBTime_Total.Text = FormatCurrency(CDec(ldblVBTIME), gs_DecimalPlacesForAmounts)
            Me.lblVBExp_Total.Text = FormatCurrency(CDec(ldblVBEXPENSES), gs_DecimalPlacesForAmounts)
            Me.lblOtherTime_Total.Text = FormatCurrency(CDec(ldblOTHERTIME), gs_DecimalPlacesForAmounts)
            Me.lblOtherExp_Total.Text = FormatCurrency(CDec(ldblOTHEREXPENSES), gs_DecimalPlacesForAmounts)


            ' With no projects the averages stay 0 instead of dividing by zero. Otherwise, e.g.,
            ' 1,200 of billed time over 3 projects gives 400.
            If ldbl_NumProjects <> 0 Then
                ldblVBAVGTIME = ldblVBTIME / ldbl_NumProjects
                ldblVBAVGEXPENSES = ldblVBEXPENSES / ldbl_NumProjects

                ldblOTHERAVGTIME = ldblOTHERTIME / ldbl_NumProjects
                ldblOTHERAVGEXPENSES = ldblOTHEREXPENSES / ldbl_NumProjects
            End If

            ' Averages use two decimal places regardless of gs_DecimalPlacesForAmounts, which
            ' governs only the totals.
            Me.lblVBTime_Avg.Text = FormatCurrency(ldblVBAVGTIME, 2)
            Me.lblVBExp_Avg.Text = FormatCurrency(ldblVBAVGEXPENSES, 2)
            Me.lblOtherTime_Avg.Text = FormatCurrency(ldblOTHERAVGTIME, 2)
            Me.lblOtherExp_Avg.Text = FormatCurrency(ldblOTHERAVGEXPENSES, 2)


            ' The second grand total adds the four averages, so it equals the first divided by the
            ' project count, e.g. 2,000 over 4 projects gives 500.
            Me.lblGrandTotal1.Text = FormatCurrency(CDec(ldblVBTIME) + CDec(ldblVBEXPENSES) + CDec(ldblOTHERTIME) + CDec(ldblOTHEREXPENSES), gs_DecimalPlacesForAmounts)
            Me.lblGrandTotal2.Text = FormatCurrency(CDec(ldblVBAVGTIME) + CDec(ldblVBAVGEXPENSES) + CDec(ldblOTHERAVGTIME) + CDec(ldblOTHERAVGEXPENSES), 2)

            ldbl_UnBilledAmt = 0
            ldbl_UnBilledCost = 0
            ldbl_BilledAmt = 0
            ldbl_BilledCost = 0



            '--- Unbilled and billed
            lstrFrom = "SELECT "
            If Session("gs_DataProvider").ToUpper = "JET" Then
                ' Only status P counts as billed; a null or any other status is unbilled, so each
                ' entry lands in exactly one of the two pairs.
                lstrFrom = lstrFrom & "SUM(IIF(TEBillStatus IS NULL OR TEBillStatus <> 'P',Amount,0)) AS UNBILLEDAMT," & _
                    "SUM(IIF(TEBillStatus IS NULL OR TEBillStatus <> 'P',TEHours*TECostRate,0)) AS UNBILLEDCOST, "
                lstrFrom = lstrFrom & "SUM(IIF(TEBillStatus = 'P',Amount,0)) AS BILLEDAMT," & _
                    "SUM(IIF(TEBillStatus = 'P',TEHours*TECostRate,0)) AS BILLEDCOST "
            Else
                lstrFrom = lstrFrom & "SUM(CASE WHEN TEBillStatus IS NULL OR TEBillStatus <> 'P' THEN Amount ELSE 0 END) AS UNBILLEDAMT," & _
                    "SUM(CASE WHEN TEBillStatus IS NULL OR TEBillStatus <> 'P' THEN TEHours*TECostRate ELSE 0 END) AS UNBILLEDCOST, "
                lstrFrom = lstrFrom & "SUM(CASE WHEN TEBillStatus = 'P' THEN Amount ELSE 0 END) AS BILLEDAMT," & _
                    "SUM(CASE WHEN TEBillStatus = 'P' THEN TEHours*TECostRate ELSE 0 END) AS BILLEDCOST "
            End If

            ' The LEFT JOIN keeps entries that have no matching transaction. The EmployeeID filter
            ' is qualified with TimeExpense so it refers to the time entry's column.
            lstrFrom = lstrFrom & "FROM TimeExpense LEFT JOIN TransactionTable ON TransactionTable.TransactionID=TimeExpense.TransactionID " & _
                "WHERE TimeExpense.EmployeeID='" & lstrEmpID & "' "

            If (lb_UseDateRange = True) Then
                If Session("gs_DataProvider").ToUpper = "SQL" Then
                    lstrFrom = lstrFrom & "AND TimeExpense.TEDate >= '" & MakeUSDATE(CDate(Me.txtStartDate.Text), False) & "' AND TimeExpense.TEDate <='" & MakeUSDATE(CDate(Me.txtEndDate.Text), False) & "'"
                Else
                    lstrFrom = lstrFrom & "AND TimeExpense.TEDate >= #" & MakeUSDATE(CDate(Me.txtStartDate.Text), False) & "# AND TimeExpense.TEDate <=#" & MakeUSDATE(CDate(Me.txtEndDate.Text), False) & "#"
                End If

            End If

            ' Only the text changes here; the connection and command type carry over from the
            ' first query.
            With lcmd_Temp
                .CommandText = lstrFrom
            End With  '  lcmd_Temp


            lrdr_Temp = lcmd_Temp.ExecuteReader

            With lrdr_Temp
                Do While .Read

                    If .Item("UNBILLEDAMT") IsNot DBNull.Value Then
                        ldbl_UnBilledAmt = CDbl(lrdr_Temp.Item("UNBILLEDAMT"))
                    End If

                    '-- Calc UnBilled Cost
                    If .Item("UNBILLEDCOST") IsNot DBNull.Value Then
                        ldbl_UnBilledCost = CDbl(lrdr_Temp.Item("UNBILLEDCOST"))
                    End If


                    If .Item("BILLEDAMT") IsNot DBNull.Value Then
                        ldbl_BilledAmt = CDbl(lrdr_Temp.Item("BILLEDAMT"))
                    End If
                    If .Item("BILLEDCOST") IsNot DBNull.Value Then
                        ldbl_BilledCost = CDbl(lrdr_Temp.Item("BILLEDCOST"))
                    End If

                Loop

                .Close()
            End With

            '--- Load Fields for UnBilled
            Me.lblUnBilledAmt.Text = FormatCurrency(CDec(ldbl_UnBilledAmt), gs_DecimalPlacesForAmounts)
            Me.lblUnBilledAmt_Cost.Text = FormatCurrency(CDec(ldbl_UnBilledCost), gs_DecimalPlacesForAmounts)
            Me.lblBilledAmt.Text = FormatCurrency(CDec(ldbl_BilledAmt), gs_DecimalPlacesForAmounts)
            Me.lblBilledCost.Text = FormatCurrency(CDec(ldbl_BilledCost), gs_DecimalPlacesForAmounts)

            '-- Set Profit Controls
            Me.lblProfit.Text = FormatCurrency(CDec(ldbl_BilledAmt - ldbl_BilledCost), gs_DecimalPlacesForAmounts)

            If ldbl_BilledCost <> 0 Then
                ' The margin reads the formatted profit back with CDec and divides it by billed
                ' cost, e.g. 2,000 / 3,000 × 100 shows "66.67 %". A zero cost shows NA rather than
                ' dividing.
                Me.lblProfit_Percent.Text = FormatNumber((CDec(Me.lblProfit.Text) / ldbl_BilledCost) * 100, 2) & " %"
            Else
                Me.lblProfit_Percent.Text = "NA"
            End If


            '--- PO
            lstrFrom = "SELECT COUNT(*) FROM PurchaseOrder " & _
                "WHERE VendorID='" & lstrEmpID & "'"


            ldblPO = gf_ExecuteQueryScalar(lstrFrom, CType(Session("cnGlobal"), OleDbConnection))

            Me.lblTotalPO.Text = ldblPO

        Catch er As Exception
            ' Page_Load's first call comes before the dates and the vendor are filled in (fp_SetDefaultCulture then
            ' zeroes the totals), so only a Refresh shows why the totals were not worked out.
            If Page.IsPostBack Then Alert.Show(er.Message, "alert")
        Finally
            ' This closes a reader left open by an error mid-read; after a normal run both readers
            ' are already closed.
            If lrdr_Temp IsNot Nothing AndAlso Not lrdr_Temp.IsClosed Then
                lrdr_Temp.Close()
            End If
        End Try
    End Sub

#End Region

End Class
