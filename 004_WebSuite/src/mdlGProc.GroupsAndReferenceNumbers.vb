' Gathers general helpers for the web pages: a per-user permission check, a client identifier
' built from host name and address, date drop-down filling, paged grid binding, loading and saving
' group memberships shown in a CheckBoxList, payment-method codes, two invoice check-digit schemes
' and a list of classification names. Most of them reach the database and the user's settings
' through HttpContext.Current.Session, reading the OleDb connection under "cnGlobal" and, for
' security, "gb_SecurityOn" and "gs_UserID", so they must run inside a request whose session
' already holds those values. gp_GetLstGroup and gp_SetLstGroup are the read and write halves of
' the same group tables, and gf_GetRFNumber relies on gf_RFAlpha_Value to turn letters into
' digits.
#Region "Imports"
Imports System
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.DataTableExtensions
Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.Mail
Imports System.Net
Imports System.Data.Common
Imports System.Data.OleDb
Imports CrystalDecisions
Imports CrystalDecisions.Web
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Math
#End Region
Partial Public Module mdlGProc

    ''' <summary>
    ''' Returns whether one permission bit is granted for a module. Without a session or without the
    ''' "gb_SecurityOn" entry it answers False, and with security switched off it answers True.
    ''' Otherwise it decodes the user's pipe-separated settings string into bits and checks bit
    ''' pSecurityBitNo, which must lie between 0 and pTotalModuleSecurityCount or the array lookup
    ''' raises.
    ''' </summary>
    Function gf_GetSingleSecuritySetting(ByVal pModuleID As Short, _
                                             ByVal pSecurityBitNo As Short, _
                                             ByVal pTotalModuleSecurityCount As Short) As Boolean

        Dim i As Short
        Dim iBit As Short
        Dim ls_TempStr As String = ""
        Dim bytSecurityBin() As Byte

        ' ReDim takes an upper bound, so the array holds pTotalModuleSecurityCount + 1 slots, and
        ' each starts at 1 (granted) so bits missing from the settings string count as allowed.
        ReDim bytSecurityBin(pTotalModuleSecurityCount)

        For i = 0 To pTotalModuleSecurityCount
            bytSecurityBin(i) = "1"
        Next

        If HttpContext.Current.Session Is Nothing OrElse HttpContext.Current.Session("gb_SecurityOn") Is Nothing Then Return False

        If HttpContext.Current.Session("gb_SecurityOn") = True Then
            ls_TempStr = gf_GetSecuritySettings(pModuleID, HttpContext.Current.Session("gs_UserID").ToUpper, HttpContext.Current.Session("cnGlobal"), True, False)

            ' Each Replace pass skips over the pipe it just wrote, so runs of empty slots need
            ' repeated passes: "|||" becomes "|1||" after one pass and "|1|1|" after the second.
            ' Empty slots therefore read as 1.
            ls_TempStr = ls_TempStr.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            ' Drops both the leading and the trailing pipe. For example, "|1||0|" becomes
            ' "|1|1|0|" above and then "1|1|0" here; an empty module's "|" becomes "".
            If Left(ls_TempStr, 1) = "|" Then ls_TempStr = Mid(ls_TempStr, 2, Math.Max(ls_TempStr.Length - 2, 0))

            ' Values are read at every second character, which assumes each one is a single
            ' character between pipes; for "1|1|0" positions 0, 2 and 4 give bits 1, 1 and 0.
            For i = 0 To Len(Trim(ls_TempStr)) - 1 Step 2
                ' Resetting the slot first means a character that can't convert to a byte leaves
                ' it at 1, and a string with more values than slots just has its extra values
                ' dropped by the swallowed index errors.
                Try
                    bytSecurityBin(iBit) = "1"
                Catch ex As Exception
                End Try

                Try
                    bytSecurityBin(iBit) = ls_TempStr.Substring(i, 1)
                Catch ex As Exception
                End Try
                iBit = iBit + 1
            Next

            ' Not binds looser than =, so this reads Not (bit = 0): any nonzero bit grants access.
            If Not bytSecurityBin(pSecurityBitNo) = 0 Then
                gf_GetSingleSecuritySetting = True
            Else
                gf_GetSingleSecuritySetting = False
            End If
        Else
            gf_GetSingleSecuritySetting = True
        End If

    End Function
    ''' <summary>
    ''' Builds "HOSTNAME_ADDRESS" for the caller, with the host name upper-cased, or an empty string
    ''' when either part can't be found or anything throws.
    ''' </summary>
    Public Function gf_GetClientComputerName() As String
        Try


            Dim ipVal1 As String = "", ipVal2 As String = ""

            Try
                'Get the clientt Hostname
                Dim hostEntry As IPHostEntry = Dns.GetHostEntry(HttpContext.Current.Request.ServerVariables("REMOTE_HOST"))
                ipVal1 = hostEntry.HostName.ToUpper
            Catch ex As Exception
            End Try

            'Get the client IP Address
            ipVal2 = ""

            ipVal2 = HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR")

            ' When a forwarded-for header is present its last comma-separated entry is taken as
            ' the address, so a header of "a,b" gives "b"; otherwise the direct remote address is
            ' used.
            If Not String.IsNullOrEmpty(ipVal2) Then
                Dim addresses As String() = ipVal2.Split(",")
                Dim lastVal As String = addresses(addresses.Length - 1)
                ipVal2 = lastVal
            Else
                ipVal2 = HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")
            End If

            ' A loopback or missing address is replaced with the first address the server resolves
            ' for its own host name, which covers requests made from the server itself.
            If ipVal2 = "127.0.0.1" OrElse String.IsNullOrEmpty(ipVal2) Then
                Try
                    Dim strHostName As String = Dns.GetHostName()
                    Dim iphe As String = Dns.GetHostAddresses(strHostName).GetValue(0).ToString
                    ipVal2 = iphe
                Catch ex As Exception
                End Try
            End If

            'Check the Hostname
            If String.IsNullOrEmpty(ipVal1) Then
                ' With no host name the address stands in for it, so the result carries the same
                ' address on both sides of the underscore.
                ipVal1 = ipVal2
            End If

            Dim ipVal As String = ipVal1 & "_" & ipVal2

            If String.IsNullOrEmpty(ipVal1) OrElse String.IsNullOrEmpty(ipVal2) Then
                gf_GetClientComputerName = String.Empty
            Else

                gf_GetClientComputerName = ipVal
            End If
        Catch ex As Exception

            gf_GetClientComputerName = String.Empty
        End Try

    End Function
    ''' <summary>
    ''' Appends choices to three existing drop-downs: months 1 to 12, days 1 to 31 and years from
    ''' 1970 up to next year but never below 2020, each item's text and value being the number.
    ''' Items are added, not replaced, so calling twice doubles them, and the day list doesn't
    ''' depend on the month chosen.
    ''' </summary>
    Public Sub gp_FillDateDropdowns(ByVal pMonthDD As DropDownList, ByVal pDayDD As DropDownList, ByVal pYearDD As DropDownList, Optional ByVal pDateRequired As Boolean = False)
        Dim l_DateInfo As New System.Globalization.DateTimeFormatInfo
        Dim i As Integer
        Dim iYY As Integer

        Dim ddItem As ListItem = Nothing

        For iYY = 1 To 12
            ddItem = New ListItem
            ddItem.Text = iYY
            ddItem.Value = iYY
            pMonthDD.Items.Add(ddItem)
        Next
        ' When pDateRequired is False a placeholder item ("MM", "DD", "YYYY") is appended after
        ' the numbers, as the last entry rather than the first.
        If pDateRequired = False Then
            pMonthDD.Items.Add("MM")
        End If

        pMonthDD.DataBind()
        ddItem = Nothing

        For i = 1 To 31
            ddItem = New ListItem
            ddItem.Text = i
            ddItem.Value = i
            pDayDD.Items.Add(ddItem)
        Next
        If pDateRequired = False Then
            pDayDD.Items.Add("DD")
        End If

        pDayDD.DataBind()
        ddItem = Nothing

        ' In any year before 2020 the list still runs to 2020; in 2030 it would run to 2031.
        For iYY = 1970 To Math.Max(2020, Year(Now) + 1)
            ddItem = New ListItem
            ddItem.Text = iYY
            ddItem.Value = iYY
            pYearDD.Items.Add(ddItem)
        Next
        If pDateRequired = False Then
            pYearDD.Items.Add("YYYY")
        End If

        pYearDD.DataBind()
        ddItem = Nothing

    End Sub
    ''' <summary>
    ''' Binds one page of a query's rows to a DataGrid that uses a virtual item count, returning the
    ''' page's table through pDT. Any exception is swallowed, leaving pDT as it was and the grid
    ''' unbound.
    ''' </summary>
    Public Sub gp_BindGridAndHandlePaging(ByVal pGrid As DataGrid, ByVal pCurrentPageIndex As Integer, ByVal psSQL As String, ByVal pbln_InitalizVirtCount As Boolean, _
                                         ByVal pPageSize As Integer, ByVal pSkipDataSource As Boolean, Optional ByRef pDT As DataTable = Nothing)
        Dim Adap As OleDbDataAdapter
        Dim ds As New DataSet

        Dim tbl As DataTable = Nothing
        Dim vcount As Integer = 0

        Try

            ' Counting runs the full query once and uses its row count as VirtualItemCount, so the
            ' pager can offer every page while only one page's rows are bound; page size is set
            ' only on this path, so later calls rely on the grid keeping it.
            If pbln_InitalizVirtCount = True Then
                Adap = New OleDbDataAdapter(psSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                Adap.Fill(ds, "DtTemp")
                vcount = ds.Tables("DtTemp").Rows.Count
                pGrid.PageSize = pPageSize
                If Not IsDBNull(vcount) Then
                    vcount = vcount
                Else
                    vcount = 1
                End If

                pGrid.VirtualItemCount = vcount
            End If

            If pCurrentPageIndex = 0 Then
                pGrid.CurrentPageIndex = 0
            Else
                pGrid.CurrentPageIndex = pCurrentPageIndex
            End If

            ' The same SQL is fetched again through gf_GetDataTable with the page index and page
            ' size, and this result is what gets bound and handed back.
            tbl = gf_GetDataTable(HttpContext.Current.Session("cnGlobal"), psSQL, _
                                   pCurrentPageIndex, pPageSize, 10000, False)

            ' With pSkipDataSource set only the paging properties change and the caller just gets
            ' the table; SelectedIndex is reset after binding so no row stays highlighted from a
            ' previous page.
            If Not pSkipDataSource Then
                BindGrid(pGrid, tbl)
                pGrid.SelectedIndex = -1
            End If

            ' pDT keeps the table even though tbl is cleared in Finally, since clearing a local
            ' doesn't affect the caller's reference.
            pDT = tbl

        Catch ex As Exception
        Finally

            tbl = Nothing
            ds = Nothing
            Adap = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Ticks the items of lstGroups whose text matches a group ID stored for record pID. TableName
    ''' picks the detail table: PROJECT, CLIENT or EMPLOYEE, with VENDOR reading the employee table
    ''' too. Matching is by trimmed item Text, not Value.
    ''' </summary>
    Public Sub gp_GetLstGroup(ByVal pID As String, ByVal TableName As String, ByRef lstGroups As CheckBoxList)
        Dim sSQL As String = ""
        Dim oCmd As OleDbCommand = Nothing
        Dim reader As OleDbDataReader = Nothing
        Dim i As Integer
        Dim i_end As Integer

        Dim sfieldmain As String = ""

        i = 0
        i_end = lstGroups.Items.Count - 1
        sfieldmain = ""

        Try
            Select Case TableName.ToUpper
                Case "PROJECT"
                    sSQL = "SELECT PGID FROM ProjectGroupDetail where ProjectID = ?"
                    sSQL = sSQL & " ORDER BY PGID;"
                    sfieldmain = "PGID"
                Case "CLIENT"
                    sSQL = "SELECT CGID FROM ClientGroupDetail where ClientID = ?"
                    sSQL = sSQL & " ORDER BY CGID;"
                    sfieldmain = "CGID"
                Case "EMPLOYEE"
                    sSQL = "SELECT EGID FROM EmployeeGroupDetail where EmployeeID = ?"
                    sSQL = sSQL & " ORDER BY EGID;"
                    sfieldmain = "EGID"
                Case "VENDOR"
                    sSQL = "SELECT EGID FROM EmployeeGroupDetail where EmployeeID = ?"
                    sSQL = sSQL & " ORDER BY EGID;"
                    sfieldmain = "EGID"
            End Select
            oCmd = New OleDbCommand(sSQL, HttpContext.Current.Session("cnGlobal"))
            ' OleDb binds "?" placeholders by position, so the parameter name is ignored; a null
            ' ID is sent as an empty string.
            oCmd.Parameters.AddWithValue("@ID", If(pID, String.Empty))
            reader = oCmd.ExecuteReader()

            ' All items are cleared before the reader is scanned, so the list ends up showing
            ' exactly the stored groups; a TableName outside the four cases leaves the SQL empty,
            ' the reader call fails and the error is swallowed before anything is cleared.
            For i = 0 To i_end
                lstGroups.Items(i).Selected = "False"
            Next

            i = 0
            While reader.Read
                For i = 0 To i_end
                    ' Every stored row is compared with every item and each match is selected;
                    ' rows with no matching item are ignored.
                    If (reader(0).ToString.Trim = lstGroups.Items(i).Text.Trim) Then
                        lstGroups.Items(i).Selected = "True"
                    End If
                Next
            End While

        Catch ex As Exception
        Finally
            If Not reader Is Nothing Then reader.Close()
            reader = Nothing
            oCmd.Dispose()
            oCmd = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the stored group memberships of record pID with the checked items of lstGroups, for
    ''' the same table choices as gp_GetLstGroup. Existing rows are deleted except the "ALL" group
    ''' (and "All Vendors" for employees and vendors), then one new row per checked item is
    ''' inserted; errors are rethrown to the caller.
    ''' </summary>
    Public Sub gp_SetLstGroup(ByVal pID As String, ByVal TableName As String, ByRef lstGroups As CheckBoxList)
        Dim oCmdSet As OleDbCommand = Nothing
        Dim da As OleDbDataAdapter = Nothing
        Dim cb As OleDbCommandBuilder = Nothing
        Dim ds As New DataSet
        Dim dr As DataRow = Nothing

        Dim sSQL As String = ""
        Dim sKeyName As String
        Dim i As Short
        Dim sCode, strKeyLst As String
        Dim i_end As Short

        sCode = ""
        strKeyLst = ""
        sKeyName = ""
        i = 0
        i_end = lstGroups.Items.Count - 1

        Try
            Select Case TableName.ToUpper
                Case "PROJECT"
                    sKeyName = "PGID"
                    sSQL = "DELETE FROM ProjectGroupDetail where ProjectID = ? AND PGID <> 'ALL';"
                    oCmdSet = New OleDbCommand(sSQL, HttpContext.Current.Session("cnGlobal"))
                    oCmdSet.Parameters.AddWithValue("@ID", If(pID, String.Empty))
                    oCmdSet.ExecuteNonQuery()
                    ' The 1=2 filter returns no rows but still gives the adapter the table's
                    ' columns, so new rows can be built in an empty table and the command builder
                    ' can generate the INSERT from this SELECT.
                    sSQL = "SELECT ProjectGroupDetail.* FROM  ProjectGroupDetail where 1=2;"
                    da = New OleDbDataAdapter(sSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                    cb = New OleDbCommandBuilder(da)
                    da.Fill(ds, "tblPGD")
                    For i = 0 To i_end
                        If (lstGroups.Items(i).Selected = "True") Then
                            sCode = lstGroups.Items(i).Text.Trim
                            ' "ALL" is skipped because the delete above left that row in place,
                            ' and inserting it would add a second copy.
                            If sCode <> "ALL" Then
                                dr = ds.Tables("tblPGD").NewRow
                                ' Each new row gets a fresh Guid as its detail key.
                                dr("PGDetailID") = System.Guid.NewGuid
                                dr("ProjectID") = pID
                                dr(sKeyName) = sCode
                                ds.Tables("tblPGD").Rows.Add(dr)
                            End If
                        End If
                    Next
                Case "CLIENT"
                    sKeyName = "CGID"
                    sSQL = "DELETE FROM ClientGroupDetail where ClientID = ? AND CGID <> 'ALL';"
                    oCmdSet = New OleDbCommand(sSQL, HttpContext.Current.Session("cnGlobal"))
                    oCmdSet.Parameters.AddWithValue("@ID", If(pID, String.Empty))
                    oCmdSet.ExecuteNonQuery()
                    sSQL = "SELECT ClientGroupDetail.* FROM  ClientGroupDetail where 1=2;"
                    da = New OleDbDataAdapter(sSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                    cb = New OleDbCommandBuilder(da)
                    da.Fill(ds, "tblPGD")
                    For i = 0 To i_end
                        If (lstGroups.Items(i).Selected = "True") Then
                            sCode = lstGroups.Items(i).Text.Trim
                            If sCode <> "ALL" Then
                                dr = ds.Tables("tblPGD").NewRow
                                dr("CGDetailID") = System.Guid.NewGuid
                                dr("ClientID") = pID
                                dr(sKeyName) = sCode
                                ds.Tables("tblPGD").Rows.Add(dr)
                            End If
                        End If
                    Next
                Case "EMPLOYEE", "VENDOR"
                    sKeyName = "EGID"
                    sSQL = "DELETE FROM EmployeeGroupDetail where EmployeeID = ? AND EGID <> 'ALL' AND EGID <> 'All Vendors';"
                    oCmdSet = New OleDbCommand(sSQL, HttpContext.Current.Session("cnGlobal"))
                    oCmdSet.Parameters.AddWithValue("@ID", If(pID, String.Empty))
                    oCmdSet.ExecuteNonQuery()
                    sSQL = "SELECT EmployeeGroupDetail.* FROM  EmployeeGroupDetail where 1=2;"
                    da = New OleDbDataAdapter(sSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                    cb = New OleDbCommandBuilder(da)
                    da.Fill(ds, "tblPGD")
                    For i = 0 To i_end
                        If (lstGroups.Items(i).Selected = "True") Then
                            sCode = lstGroups.Items(i).Text.Trim
                            If sCode <> "ALL" And sCode <> "All Vendors" Then
                                dr = ds.Tables("tblPGD").NewRow
                                dr("EGDetailID") = System.Guid.NewGuid
                                dr("EmployeeID") = pID
                                dr(sKeyName) = sCode
                                ds.Tables("tblPGD").Rows.Add(dr)
                            End If
                        End If
                    Next
            End Select

            ' With an unmatched TableName no adapter exists, but the DataSet has no added rows
            ' either, so Update is never reached; likewise when nothing is checked the call ends
            ' right after the delete.
            If ds.HasChanges(DataRowState.Added) Then
                da.Update(ds, "tblPGD")
            End If

        Catch ex As Exception
            Throw
        Finally
            If Not oCmdSet Is Nothing Then oCmdSet.Dispose()
            oCmdSet = Nothing
            If Not da Is Nothing Then da.Dispose()
            da = Nothing
            If Not cb Is Nothing Then cb.Dispose()
            cb = Nothing
            ds.Dispose()
            ds = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Maps a payment-method name, trimmed and case-insensitive, to its numeric code; " cash "
    ''' gives 2, and any unknown name falls back to 1, the same code as CHECK.
    ''' </summary>
    Public Function gf_PaymentMethod(ByVal pddPayMethod As String) As Integer
        Select Case pddPayMethod.Trim.ToUpper
            Case "CASH"
                gf_PaymentMethod = 2
            Case "CHECK"
                gf_PaymentMethod = 1
            Case "CREDIT"
                gf_PaymentMethod = 3
            Case "CREDIT CARD"
                gf_PaymentMethod = 7
            Case "DEBIT"
                gf_PaymentMethod = 6
            Case "EFT"
                gf_PaymentMethod = 8
            Case "MONEY ORDER"
                gf_PaymentMethod = 9
            Case "WRITEOFF"
                gf_PaymentMethod = 4
            Case "OTHER"
                gf_PaymentMethod = 5
            Case "USE RETAINER"
                gf_PaymentMethod = 10
            Case "NSF"
                gf_PaymentMethod = 11
            Case Else
                gf_PaymentMethod = 1
        End Select
    End Function
    ''' <summary>
    ''' Appends a check digit to an all-digit invoice number using weights 7, 3, 1 repeating from
    ''' the rightmost digit, returning DBNull.Value for any non-digit or on error. For "123": 3×7 +
    ''' 2×3 + 1×1 = 28, the next multiple of ten is 30, the check digit is 2 and the result is
    ''' "1232".
    ''' </summary>
    Function gf_GETReferenceNum(ByVal pInvoiceNo As String) As Object
        Try


            Dim vCheck As Integer = 7
            Dim iCheck As Integer = 0
            Dim sLastDig As String = ""
            Dim sCheckSum As String
            Dim iLenInvoiceNo As Integer
            Dim iLastDig, iCheckSubtract As Integer
            Dim sTempInvocieNo As String = ""

            iLenInvoiceNo = Len(pInvoiceNo)
            sTempInvocieNo = pInvoiceNo
            ' pInvoiceNo is shortened by one character each pass, so sLastDig is always the next
            ' digit from the right, while sTempInvocieNo keeps the full number for the digit test
            ' and the result.
            For indx As Integer = 1 To iLenInvoiceNo
                If Not IsNumeric(Mid(sTempInvocieNo, iLenInvoiceNo, 1)) Then
                    Return DBNull.Value
                End If
                iLenInvoiceNo = iLenInvoiceNo - 1
                sLastDig = pInvoiceNo.Substring(Len(pInvoiceNo) - 1, 1)
                pInvoiceNo = pInvoiceNo.ToString.Substring(0, iLenInvoiceNo)
                Select Case vCheck
                    Case 7
                        iCheck = iCheck + (Integer.Parse(sLastDig) * 7)
                        vCheck = 3
                    Case 3
                        iCheck = iCheck + (Integer.Parse(sLastDig) * 3)
                        vCheck = 1
                    Case 1
                        iCheck = iCheck + (Integer.Parse(sLastDig))
                        vCheck = 7
                End Select
            Next

            iCheckSubtract = 0
            iLastDig = 0
            ' The check digit is the distance to the next multiple of ten: a sum ending in 0 gives
            ' 0, otherwise the last digit is replaced by 0 and 10 added; for a sum of 7, "" & "0"
            ' is 0, plus 10 gives 10, so the digit is 3.
            iLastDig = iCheck.ToString.Substring(Len(iCheck.ToString) - 1, 1)
            If iLastDig <> 0 Then
                iCheckSubtract = Integer.Parse(iCheck.ToString.Substring(0, Len(iCheck.ToString) - 1) & "0") + 10
            Else
                iCheckSubtract = iCheck
            End If
            ' An empty invoice number skips the loop and yields "0".
            sCheckSum = sTempInvocieNo.ToString & (iCheckSubtract - iCheck)

            Return sCheckSum
        Catch ex As Exception
            Return DBNull.Value
        End Try
    End Function

    ''' <summary>
    ''' Returns every descendant of ctl, depth first, each control followed by its own children
    ''' before its next sibling; ctl itself isn't included. For a page holding a Panel with a
    ''' TextBox, then a Button, the order is Panel, TextBox, Button.
    ''' </summary>
    Function AllControls(ByVal ctl As Control) As IEnumerable(Of Control)
        Dim list As New List(Of Control)
        If ctl.HasControls Then
            For Each c As Control In ctl.Controls
                list.Add(c)
                list = list.Concat(AllControls(c)).ToList()
            Next
        End If
        Return list
    End Function


    ''' <summary>
    ''' Converts one letter, in either case, to its two-digit value A=10 through Z=35; anything else
    ''' gives 36, which gf_GetRFNumber treats as invalid.
    ''' </summary>
    Private Function gf_RFAlpha_Value(ByVal pRFValue As String) As Integer

        Select Case pRFValue.ToString.ToUpper
            Case "A"
                gf_RFAlpha_Value = 10
            Case "B"
                gf_RFAlpha_Value = 11
            Case "C"
                gf_RFAlpha_Value = 12
            Case "D"
                gf_RFAlpha_Value = 13
            Case "E"
                gf_RFAlpha_Value = 14
            Case "F"
                gf_RFAlpha_Value = 15
            Case "G"
                gf_RFAlpha_Value = 16
            Case "H"
                gf_RFAlpha_Value = 17
            Case "I"
                gf_RFAlpha_Value = 18
            Case "J"
                gf_RFAlpha_Value = 19
            Case "K"
                gf_RFAlpha_Value = 20
            Case "L"
                gf_RFAlpha_Value = 21
            Case "M"
                gf_RFAlpha_Value = 22
            Case "N"
                gf_RFAlpha_Value = 23
            Case "O"
                gf_RFAlpha_Value = 24
            Case "P"
                gf_RFAlpha_Value = 25
            Case "Q"
                gf_RFAlpha_Value = 26
            Case "R"
                gf_RFAlpha_Value = 27
            Case "S"
                gf_RFAlpha_Value = 28
            Case "T"
                gf_RFAlpha_Value = 29
            Case "U"
                gf_RFAlpha_Value = 30
            Case "V"
                gf_RFAlpha_Value = 31
            Case "W"
                gf_RFAlpha_Value = 32
            Case "X"
                gf_RFAlpha_Value = 33
            Case "Y"
                gf_RFAlpha_Value = 34
            Case "Z"
                gf_RFAlpha_Value = 35
            Case Else
                gf_RFAlpha_Value = 36
        End Select
    End Function

    ''' <summary>
    ''' Builds an "RF" reference: two check digits computed mod 97 over the invoice number, followed
    ''' by the number unchanged. Letters are allowed and turned into digits for the check only; any
    ''' other character, or an error, yields DBNull.Value.
    ''' </summary>
    Public Function gf_GetRFNumber(ByVal pInvoiceNo As String) As Object
        Try


            Dim iLenInvoiceNo As Integer
            Dim sTempInvocieNoRight As String = ""
            Dim sKey As String = ""
            Dim dRFCheckSum As Double = 0
            Dim sRFCheckSum As String = ""

            sRFCheckSum = ""
            sTempInvocieNoRight = ""
            sKey = ""
            iLenInvoiceNo = Len(pInvoiceNo)

            sTempInvocieNoRight = pInvoiceNo
            ' Scans right to left; each letter found is replaced everywhere in pInvoiceNo by its
            ' value, so "A1" becomes "101", while digits pass through.
            For indx As Integer = 1 To iLenInvoiceNo

                sKey = Mid(sTempInvocieNoRight, iLenInvoiceNo, 1)
                iLenInvoiceNo = iLenInvoiceNo - 1
                If Not IsNumeric(sKey) Then
                    If gf_RFAlpha_Value(sKey) = 36 Then
                        Return DBNull.Value
                    Else
                        pInvoiceNo = pInvoiceNo.ToString.Replace(sKey, gf_RFAlpha_Value(sKey))
                    End If

                End If

            Next

            ' "271500" is "RF00" written the same way (R=27, F=15, then 00), so the check is
            ' computed with the prefix moved to the end.
            sRFCheckSum = pInvoiceNo & "271500"
            For Each cDigit As Char In sRFCheckSum
                ' Reducing mod 97 after each digit keeps the running value below 97, so numbers of
                ' any length never overflow. For "1", "1271500" leaves 24, and 98 − 24 = 74 gives
                ' "RF741".
                dRFCheckSum = (dRFCheckSum * 10 + Integer.Parse(cDigit.ToString)) Mod 97
            Next
            sRFCheckSum = "RF" & (98 - dRFCheckSum).ToString("00") & sTempInvocieNoRight
            Return sRFCheckSum

        Catch ex As Exception
            Return DBNull.Value
        End Try
    End Function

#Region "ClassificationTE"
    ''' <summary>
    ''' Returns one column named ID listing every distinct non-null classification from the fee
    ''' schedule detail, project control and employee titles; Entrytype "TE" reads FeeScheduleDetail
    ''' and any other value reads FeeScheduleDetailExp. Returns Nothing on error.
    ''' </summary>
    Function gf_GetClassificationTE_EL(ByVal Entrytype As String) As DataTable
        Try
            Dim sSQL2 As String
            sSQL2 = "SELECT DISTINCT(Classification)AS ID FROM ("
            If Entrytype = "TE" Then
                sSQL2 += "SELECT Distinct(Classification) FROM FeeScheduleDetail "
            Else
                sSQL2 += "SELECT DISTINCT(Classification) FROM FeeScheduleDetailExp "
            End If
            sSQL2 += "UNION "
            sSQL2 += "SELECT DISTINCT(Classification) FROM ProjectControl "
            sSQL2 += "UNION "
            ' UNION already removes duplicates across the three sources, and the outer WHERE drops
            ' nulls from all of them at once.
            sSQL2 += "SELECT DISTINCT(EmpTitle) AS Classification From Employee) [Query] WHERE Classification is not null;"
            Return gf_GetDataTable(HttpContext.Current.Session("cnGlobal"), sSQL2, 0, 0, 0, True)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
#End Region

End Module
