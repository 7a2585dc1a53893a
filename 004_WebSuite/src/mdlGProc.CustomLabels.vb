' With Option Strict Off, the untyped session value can be assigned to the Connection property and
' the Object returned by ExecuteScalar can be joined with "" without explicit casts; both
' conversions happen at run time.
Option Strict Off
Option Explicit On

Imports System.Web.HttpContext
Imports System.Data.OleDb
Partial Public Module mdlGProc


    ''' <summary>
    ''' Fills session keys with display captions for entities and fields. Each key is first given a
    ''' built-in default, then overwritten by the matching cFieldCaption row in CustomLabel when
    ''' that row holds a non-blank caption. One OleDbCommand on the session's shared connection is
    ''' reused for every lookup, and only its CommandText changes. Pages read these keys afterwards,
    ''' so this must run once the session connection exists.
    ''' </summary>
    Public Sub gp_GetCustomLabels()
        Dim cnCommand As OleDbCommand
        Dim gsTmp As String = ""
        cnCommand = New OleDbCommand
        ' This assignment sits outside any Try. A session value that cannot be converted to an
        ' OleDbConnection makes the sub throw before any key is set. A missing connection only
        ' makes each ExecuteScalar fail inside its Try, so every key keeps its default.
        cnCommand.Connection = Current.Session("cnGlobal")

        ' The default is written before the query so the key always holds a value, even when the
        ' lookup throws and the empty Catch swallows the error.
        Current.Session("CompanyCustomLabel") = "Company"
        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='CAPTION';"
            ' ExecuteScalar returns Nothing when no row matches and DBNull for a NULL caption.
            ' Joining either with "" gives an empty string, so gsTmp is never Nothing and the Trim
            ' call below cannot fail.
            gsTmp = cnCommand.ExecuteScalar & ""
            ' Whitespace-only captions count as blank. A stored "   " keeps "Company", while "
            ' Firm " is stored untrimmed as "  Firm ".
            If Not gsTmp.Trim = "" Then Current.Session("CompanyCustomLabel") = gsTmp
        Catch
        End Try

        Current.Session("CMainExpenseTax") = "Main Expense Tax"
        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='Main Expense Tax (MET)';"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not gsTmp.Trim = "" Then Current.Session("CMainExpenseTax") = gsTmp
        Catch
        End Try

        Current.Session("CMainServiceTax") = "Main Service Tax"
        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='Main Service Tax (MST)';"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not gsTmp.Trim = "" Then Current.Session("CMainServiceTax") = gsTmp
        Catch
        End Try
        ' Picks the default spelling from the current region's display name compared in upper
        ' case. A region shown as "United States" gives "Check", and any other, such as "Canada",
        ' gives "Cheque". A non-blank CustomLabel caption then replaces either one.
        If (System.Globalization.RegionInfo.CurrentRegion.DisplayName.ToString.ToUpper = "UNITED STATES") Then
            Current.Session("CMainCheck") = "Check"
        Else
            Current.Session("CMainCheck") = "Cheque"
        End If

        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='Check';"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not gsTmp.Trim = "" Then Current.Session("CMainCheck") = gsTmp
        Catch
        End Try

        Current.Session("TECustomLabel") = "Time Entry"
        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='CAPTION';"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not gsTmp.Trim = "" Then Current.Session("TECustomLabel") = gsTmp
        Catch
        End Try

        Current.Session("TECustomLabelFlag1") = "Flag 1"
        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='Flag1';"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not gsTmp.Trim = "" Then Current.Session("TECustomLabelFlag1") = gsTmp
        Catch
        End Try

        Current.Session("TECustomLabelFlag2") = "Flag 2"
        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='Flag2';"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not gsTmp.Trim = "" Then Current.Session("TECustomLabelFlag2") = gsTmp
        Catch
        End Try

        Current.Session("TECustomLabelFlag3") = "Flag 3"
        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='Flag3';"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not gsTmp.Trim = "" Then Current.Session("TECustomLabelFlag3") = gsTmp
        Catch
        End Try

        ' Here the session key is the same text as the field name and its default, so readers look
        ' up "B-Hrs" directly.
        Current.Session("B-Hrs") = "B-Hrs"
        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='B-Hrs';"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not gsTmp.Trim = "" Then Current.Session("B-Hrs") = gsTmp
        Catch
        End Try

        ' Other code must read this exact key, "VNDRCustonLabel", because no other spelling is set
        ' here.
        Current.Session("VNDRCustonLabel") = "Vendor"
        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Vendor' AND cFieldName='CAPTION';"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not gsTmp.Trim = "" Then Current.Session("VNDRCustonLabel") = gsTmp
        Catch
        End Try

        Current.Session("ELCustomLabel") = "Expense Log"
        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName='CAPTION'"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not gsTmp.Trim = "" Then Current.Session("ELCustomLabel") = gsTmp
        Catch
        End Try


        ' The Project and Employee captions use the gs_<Table>_CusLabels_0 key form, unlike the
        ' *_CustomLabel keys around them.
        Current.Session("gs_Project_CusLabels_0") = "Project"
        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='CAPTION'"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not gsTmp.Trim = "" Then Current.Session("gs_Project_CusLabels_0") = gsTmp
        Catch
        End Try

        Current.Session("gs_Employee_CusLabels_0") = "Employee"
        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Employee' AND cFieldName='CAPTION'"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not gsTmp.Trim = "" Then Current.Session("gs_Employee_CusLabels_0") = gsTmp
        Catch
        End Try

        Current.Session("EC_CustomLabel") = "Expense"
        Try
            ' The table name queried is 'Expense Code', but the key and default are just
            ' "Expense". The same applies to 'Activity Code' below.
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Code' AND cFieldName='CAPTION'"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not gsTmp.Trim = "" Then Current.Session("EC_CustomLabel") = gsTmp
        Catch
        End Try

        Current.Session("Client_CustomLabel") = "Client"
        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client' AND cFieldName='CAPTION'"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not gsTmp.Trim = "" Then Current.Session("Client_CustomLabel") = gsTmp

        Catch
        End Try
        Current.Session("ClientCon_CustomLabel") = "Client Contact"

        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client Contact' AND cFieldName='CAPTION'"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not gsTmp.Trim = "" Then Current.Session("ClientCon_CustomLabel") = gsTmp

        Catch
        End Try

        Current.Session("Activity_CustomLabel") = "Activity"

        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Activity Code' AND cFieldName='CAPTION'"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not gsTmp.Trim = "" Then Current.Session("Activity_CustomLabel") = gsTmp
        Catch
        End Try

        Current.Session("Budget_CustomLabel") = "Budget"

        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Budget' AND cFieldName='CAPTION'"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not gsTmp.Trim = "" Then Current.Session("Budget_CustomLabel") = gsTmp
        Catch
        End Try

        Current.Session("Estimate_CustomLabel") = "Estimate"

        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Estimate' AND cFieldName='CAPTION'"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not gsTmp.Trim = "" Then Current.Session("Estimate_CustomLabel") = gsTmp
        Catch
        End Try

        ' Repeats the first lookup of this sub with the same table and field. It resets
        ' CompanyCustomLabel to "Company" and then reapplies the same caption, so the final value
        ' matches the first pass unless the row changed in between.
        Current.Session("CompanyCustomLabel") = "Company"
        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='CAPTION'"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not gsTmp.Trim = "" Then Current.Session("CompanyCustomLabel") = gsTmp
        Catch
        End Try

        ' Net Bill, Late Fee, Hours and Invoice are stored as field names under the 'Company'
        ' table, not as CAPTION rows of their own tables.
        Current.Session("NetBill_CustomLabel") = "Net Bill"
        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName = 'Net Bill';"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not gsTmp.Trim = "" Then Current.Session("NetBill_CustomLabel") = gsTmp
        Catch
        End Try

        Current.Session("LateFee_CustomLabel") = "Late Fee"
        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName = 'Late Fee';"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not gsTmp.Trim = "" Then Current.Session("LateFee_CustomLabel") = gsTmp
        Catch
        End Try


        Current.Session("Hours_CustomLabel") = "Hours"
        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName = 'Hours';"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not gsTmp.Trim = "" Then Current.Session("Hours_CustomLabel") = gsTmp
        Catch
        End Try

        Current.Session("Invoice_CustomLabel") = "Invoice"
        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName = 'Invoice';"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not gsTmp.Trim = "" Then Current.Session("Invoice_CustomLabel") = gsTmp
        Catch
        End Try



        ' Queries the same MST field as the earlier CMainServiceTax block. A non-blank result is
        ' written to both keys, so they end equal. If the query fails or is blank, CMainServiceTax
        ' keeps whatever the earlier block set.
        Current.Session("gs_Company_CusLabels_12") = "Main Service Tax"
        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName = 'Main Service Tax (MST)';"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not (gsTmp.Trim = "") Then
                Current.Session("gs_Company_CusLabels_12") = gsTmp
                Current.Session("CMainServiceTax") = gsTmp
            End If
        Catch
        End Try

        ' Mirrors the MST block for the expense tax and keeps gs_Company_CusLabels_13 and
        ' CMainExpenseTax in step the same way.
        Current.Session("gs_Company_CusLabels_13") = "Main Expense Tax"
        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName = 'Main Expense Tax (MET)';"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not (gsTmp.Trim = "") Then
                Current.Session("gs_Company_CusLabels_13") = gsTmp
                Current.Session("CMainExpenseTax") = gsTmp
            End If
        Catch
        End Try

        ' The default is plural ("Purchase Orders") while the table name is singular; a custom
        ' caption replaces the whole text as stored.
        Current.Session("PurchaseOrder_CustomLabel") = "Purchase Orders"
        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Purchase Order' AND cFieldName='CAPTION'"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not gsTmp.Trim = "" Then Current.Session("PurchaseOrder_CustomLabel") = gsTmp
        Catch
        End Try

        ' The session key contains a space and must be read with that exact string.
        Current.Session("Vendor Bill_CustomLabel") = "Vendor Bill"

        Try
            cnCommand.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Vendor Bill' AND cFieldName='CAPTION'"
            gsTmp = cnCommand.ExecuteScalar & ""
            If Not gsTmp.Trim = "" Then Current.Session("Vendor Bill_CustomLabel") = gsTmp
        Catch
        End Try

        ' Disposing the command does not close the shared session connection, so the connection
        ' stays usable by the next caller.
        cnCommand.Dispose()
        cnCommand = Nothing
    End Sub
    ''' <summary>
    ''' Loads the default activity codes and the decimal-place count from BQSTable parameter rows
    ''' into session keys. It uses the same default-then-override pattern as gp_GetCustomLabels on
    ''' the session connection, with one reused command.
    ''' </summary>
    Public Sub gp_GetCustomActivities()
        Dim cnCommand As OleDbCommand
        Dim gsTmp As String

        cnCommand = New OleDbCommand
        cnCommand.Connection = Current.Session("cnGlobal")

        ' The default code is kept unless BQSTable has a non-blank ParamValue for ACTIVITY_COMP. A
        ' missing row, a NULL value or a failed query all leave "GEN:COMP".
        Current.Session("gs_DefaultGENCOMP") = "GEN:COMP"
        Try
            cnCommand.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName = 'ACTIVITY_COMP' ;"
            gsTmp = cnCommand.ExecuteScalar & ""

            If Not gsTmp.Trim = "" Then Current.Session("gs_DefaultGENCOMP") = gsTmp
        Catch
        End Try

        Current.Session("gs_DefaultGENHOL") = "GEN:HOL"
        Try
            cnCommand.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_HOL';"
            gsTmp = cnCommand.ExecuteScalar & ""

            If Not gsTmp.Trim = "" Then Current.Session("gs_DefaultGENHOL") = gsTmp
        Catch
        End Try

        Current.Session("gs_DefaultGENSICK") = "GEN:SICK"
        Try
            cnCommand.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_SICK';"
            gsTmp = cnCommand.ExecuteScalar & ""

            If Not gsTmp.Trim = "" Then Current.Session("gs_DefaultGENSICK") = gsTmp
        Catch
        End Try

        Current.Session("gs_DefaultGENVAC") = "GEN:VAC"
        Try
            cnCommand.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_VAC';"
            gsTmp = cnCommand.ExecuteScalar & ""

            If Not gsTmp.Trim = "" Then Current.Session("gs_DefaultGENVAC") = gsTmp
        Catch
        End Try


        ' Stored as an Integer, not a string, so readers get a number either way.
        Current.Session("No_Decimals") = 2
        Try
            cnCommand.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='MISC_DECIMAL_PLACES';"
            gsTmp = cnCommand.ExecuteScalar & ""

            ' CInt converts the text with banker's rounding, so "3" gives 3 and "2.5" gives 2.
            ' Non-numeric text such as "two" throws; the Catch swallows it and the session keeps
            ' 2.
            If Not gsTmp.Trim = "" Then Current.Session("No_Decimals") = CInt(gsTmp)
        Catch
        End Try


        ' Only the command is released; the session connection is left open for later calls.
        cnCommand.Dispose()

    End Sub

End Module
