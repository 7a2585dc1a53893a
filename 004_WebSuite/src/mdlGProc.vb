Imports System.Web
Imports System.Web.UI
Imports System.Configuration
Imports System.Web.UI.WebControls
Imports System.Text
Imports System.Web.SessionState

Partial Public Module mdlGProc

    '-------------------------------------------------------------------------------
    '  Opens ColumnChooser Window and stores column selection settings
    '-------------------------------------------------------------------------------
    Public Sub gp_OpenColumnChooser(ByRef grid As DataGrid, ByVal Session As HttpSessionState, ByVal Page1 As Page, _
                                    ByVal ls_PageName As String, ByVal pExcludeFromColumnChooser As String, _
                                    Optional ByVal pPermanentHiddenGridCols As String = "", Optional pheight As Integer = 300)

        ' On any failure only the column list is cleared; gridName and the exclude list may
        ' already be set.
        Try
            Dim w_CheckedColumns As New StringBuilder

            'Variable Declaration
            Dim lic_Temp As Integer = 0

            ''Adds datagrid columns and column values to a string.  
            ''The string is passed to a session variable to pass onto the column chooser.
            For lic_Temp = 0 To grid.Columns.Count - 1
                ' InStr does a substring search over the joined list, so a header that is only
                ' part of a listed name (such as "Date" against "Invoice Date") is skipped as
                ' well. When the list is non-empty, a blank header is also skipped, because InStr
                ' finds an empty search string at position 1.
                If InStr(1, Join(pPermanentHiddenGridCols.Split("|"), vbNullChar), grid.Columns(lic_Temp).HeaderText.Trim) > 0 Then Continue For
                If InStr(1, Join(pExcludeFromColumnChooser.Split("|"), vbNullChar), grid.Columns(lic_Temp).HeaderText.Trim) > 0 Then Continue For

                'Check for TemplateColumns
                If TypeOf (grid.Columns(lic_Temp)) Is TemplateColumn Then
                    ' Template columns marked with the hiddenColumn or showColumn class are shown
                    ' or hidden by CSS, so their state is read from the class instead of from
                    ' Visible.
                    If CType(grid.Columns(lic_Temp), TemplateColumn).HeaderStyle.CssClass = "hiddenColumn" Or CType(grid.Columns(lic_Temp), TemplateColumn).HeaderStyle.CssClass = "showColumn" Then
                        If CType(grid.Columns(lic_Temp), TemplateColumn).HeaderStyle.CssClass = "hiddenColumn" Then
                            w_CheckedColumns.Append("False")
                        Else
                            w_CheckedColumns.Append("True")
                        End If
                    Else
                        w_CheckedColumns.Append(grid.Columns(lic_Temp).Visible.ToString)
                    End If
                Else
                    w_CheckedColumns.Append(grid.Columns(lic_Temp).Visible.ToString)
                End If

                w_CheckedColumns.Append(",")
            Next lic_Temp
            w_CheckedColumns.Append("|")
            w_CheckedColumns.Append(",")
            ' Both loops must apply the same skip tests, because the status list and the name list
            ' are matched only by position when read back. Example result:
            ' "True,False,|,Name,Date,".
            For lic_Temp = 0 To grid.Columns.Count - 1
                If InStr(1, Join(pPermanentHiddenGridCols.Split("|"), vbNullChar), grid.Columns(lic_Temp).HeaderText.Trim) > 0 Then Continue For
                If InStr(1, Join(pExcludeFromColumnChooser.Split("|"), vbNullChar), grid.Columns(lic_Temp).HeaderText.Trim) > 0 Then Continue For

                ' A "&nbsp;" header is stored as a single space.
                w_CheckedColumns.Append(IIf(grid.Columns(lic_Temp).HeaderText.Trim = "&nbsp;", " ", grid.Columns(lic_Temp).HeaderText.Trim))
                w_CheckedColumns.Append(",")
            Next

            Session("ColumnChooserColumns") = w_CheckedColumns.ToString

            ' The settings lookups below read this same grid ID and page name, prefixed with "CC".
            Session("gridName") = grid.ID + ls_PageName

            Session("DontChangeVisibilityStatus") = pExcludeFromColumnChooser

            Dim LeftPosition, RightPosition As Int16
            LeftPosition = 420
            RightPosition = 245
            Dim Height As Int16
            Height = 300

            If pheight <> Height Then
                Height = pheight
            End If

            If Not (grid.Style.Item("left") Is Nothing) Then
                If Not (grid.Style.Item("top") Is Nothing) Then
                    ' The top offset goes into LeftPosition and the left offset into
                    ' RightPosition, matching top= and left= in the script below. Values must be
                    ' pixel strings such as "120px", which gives 120. A value without
                    ' "px", or one above 32767, throws, and the Catch clears the column list.
                    LeftPosition = CShort(Mid(grid.Style.Item("top"), 1, grid.Style.Item("top").IndexOf("px")))
                    RightPosition = CShort(Mid(grid.Style.Item("left"), 1, grid.Style.Item("left").IndexOf("px")))
                End If
            End If
            ' Only the first block registered per request under this type and the key "MyWin" is
            ' emitted. A later call in the same request that uses the same key, such as a filter
            ' window, is ignored.
            Page1.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "MyWin", "<script language=Javascript> var Wnd=window.open('../ColumnChooser.aspx','ColumnChooser','status=0,top=" & LeftPosition & ",left=" & RightPosition & ",toolbar=0,height=" & Height & ",scrollbars=1,resizable=0, width=325');Wnd.focus();</script>")

        Catch excep As Exception
            'Clear Session State Variable
            Session("ColumnChooserColumns") = Nothing
        End Try

    End Sub

    '-------------------------------------------------------------------------------
    '  Sets datagrid columns visible based on Column Chooser settings stored in 
    '  the Settings table by column and user
    '-------------------------------------------------------------------------------
    Public Sub gp_SetColumnChooserSettings(ByRef grid As DataGrid, ByVal Session As HttpSessionState, ByVal ls_PageName As String)

        Try
            Dim DisplayStatus As String()
            ' Retrieve the string of comma-delimited list of visible and hidden columns 
            Dim ColumnChooserSettings As String = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), _
                                                                 "CC" & grid.ID & ls_PageName, _
                                                                 "", _
                                                                 True, UCase(Session("gs_UserID")))

            If String.IsNullOrEmpty(ColumnChooserSettings) Then Exit Sub

            ' Get the first mapped grid name from settings
            Dim gridname As String = ColumnChooserSettings.Split("$")(1)

            ' The stored setting must hold "$" followed by this grid's ID and page name. Without a
            ' "$" the Split index throws, the Catch swallows it and the grid is left unchanged.
            If gridname <> grid.ID & ls_PageName Then Exit Sub

            'Get the text before the string "vbNullChar" under pipe2
            '(text after the first pipe and before the second pipe)
            'Get Display Status before the 2nd pipe (visible or not visible) which is found 
            'after the first pipe
            DisplayStatus = ColumnChooserSettings.Split("|")(0).Remove(ColumnChooserSettings.Split("|")(0).LastIndexOf(",")).Split(",")

            'Get the Column Header text after the 2nd pipe
            Dim gdTemp As String = ColumnChooserSettings.Split("|")(1).Remove(ColumnChooserSettings.Split("|")(1).LastIndexOf(","))
            'Extract the header names from the gdTemp string
            Dim strColumns As String() = gdTemp.Substring(ColumnChooserSettings.Split("|")(1).IndexOf(",") + 1).Split(",")

            Dim colCollection As DataGridColumnCollection = grid.Columns
            For iFormat = 0 To strColumns.Length - 1
                If colCollection Is Nothing Then Exit Sub

                For iCol = 0 To colCollection.Count - 1
                    If strColumns(iFormat) = "" Then Exit For
                    If colCollection(iCol).HeaderText = strColumns(iFormat) Then
                        If DisplayStatus(iFormat) = "" Then Exit For

                        'check for Template Columns
                        If TypeOf (colCollection(iCol)) Is TemplateColumn Then
                            If CType(colCollection(iCol), TemplateColumn).HeaderStyle.CssClass = "hiddenColumn" Or CType(colCollection(iCol), TemplateColumn).HeaderStyle.CssClass = "showColumn" Then
                                ' The status text is converted to Boolean implicitly, so only
                                ' values such as "True" or "False" work. Anything else throws, and
                                ' the Catch stops the remaining columns from being applied.
                                If DisplayStatus(iFormat) Then
                                    ' Reset clears every header and item style set on the column,
                                    ' not only the class, before the show or hide class is
                                    ' applied.
                                    CType(colCollection(iCol), TemplateColumn).HeaderStyle.Reset()
                                    CType(colCollection(iCol), TemplateColumn).ItemStyle.Reset()
                                    CType(colCollection(iCol), TemplateColumn).HeaderStyle.CssClass = "showColumn"
                                    CType(colCollection(iCol), TemplateColumn).ItemStyle.CssClass = "showColumn"
                                Else
                                    CType(colCollection(iCol), TemplateColumn).HeaderStyle.Reset()
                                    CType(colCollection(iCol), TemplateColumn).ItemStyle.Reset()
                                    CType(colCollection(iCol), TemplateColumn).HeaderStyle.CssClass = "hiddenColumn"
                                    CType(colCollection(iCol), TemplateColumn).ItemStyle.CssClass = "hiddenColumn"
                                End If
                            Else
                                colCollection(iCol).Visible = DisplayStatus(iFormat)
                            End If
                        Else
                            colCollection(iCol).Visible = DisplayStatus(iFormat)
                        End If

                        ' Columns are matched by header text, not by index; with duplicate headers
                        ' only the first match is updated.
                        Exit For
                    End If

                Next
            Next

        Catch excep As Exception

        End Try

    End Sub


    Public Sub gp_SetDefaultColumnChooserSettings(ByRef grid As DataGrid, ByVal Session As HttpSessionState, ByVal ls_PageName As String, _
                                                  ByVal pDefaultColChooserSettings As String)

        Try
            Dim DisplayStatus As String()
            ' Retrieve the string of comma-delimited list of visible and hidden columns 
            Dim ColumnChooserSettings As String = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), _
                                                                 "CC" & grid.ID & ls_PageName, _
                                                                 "", _
                                                                 True, UCase(Session("gs_UserID")))

            ' The default string must follow the stored format, including the "$" grid name, or
            ' nothing is applied.
            If String.IsNullOrEmpty(ColumnChooserSettings) Then ColumnChooserSettings = pDefaultColChooserSettings

            ' Get the first mapped grid name from settings
            Dim gridname As String = ColumnChooserSettings.Split("$")(1)

            If gridname <> grid.ID & ls_PageName Then Exit Sub

            'Get the text before the string "vbNullChar" under pipe2
            '(text after the first pipe and before the second pipe)
            'Get Display Status before the 2nd pipe (visible or not visible) which is found 
            'after the first pipe
            DisplayStatus = ColumnChooserSettings.Split("|")(0).Remove(ColumnChooserSettings.Split("|")(0).LastIndexOf(",")).Split(",")

            'Get the Column Header text after the 2nd pipe
            Dim gdTemp As String = ColumnChooserSettings.Split("|")(1).Remove(ColumnChooserSettings.Split("|")(1).LastIndexOf(","))
            'Extract the header names from the gdTemp string
            Dim strColumns As String() = gdTemp.Substring(ColumnChooserSettings.Split("|")(1).IndexOf(",") + 1).Split(",")

            Dim colCollection As DataGridColumnCollection = grid.Columns
            For iFormat = 0 To strColumns.Length - 1
                If colCollection Is Nothing Then Exit Sub

                For iCol = 0 To colCollection.Count - 1
                    If strColumns(iFormat) = "" Then Exit For
                    If colCollection(iCol).HeaderText = strColumns(iFormat) Then
                        If DisplayStatus(iFormat) = "" Then Exit For
                        ' Unlike gp_SetColumnChooserSettings, this method toggles template columns
                        ' through Visible, not through the hiddenColumn and showColumn classes.
                        colCollection(iCol).Visible = DisplayStatus(iFormat)
                        Exit For
                    End If
                Next
            Next

        Catch excep As Exception

        End Try

    End Sub

    Public Function gf_CheckInColumnChooser(ByVal grid As DataGrid, ByVal pColumnToSearch As String, _
                                            ByVal Session As HttpSessionState, ByVal ls_PageName As String) As Boolean
        Try
            Dim DisplayStatus As String()
            Dim Columns As String()
            ' Retrieve the string of comma-delimited list of visible and hidden columns 
            Dim ColumnChooserSettings As String = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), _
                                                                 "CC" & grid.ID & ls_PageName, _
                                                                 "", _
                                                                 True, UCase(Session("gs_UserID")))

            If String.IsNullOrEmpty(ColumnChooserSettings) Then Exit Function

            ' Get the first mapped grid name from settings
            Dim gridname As String = ColumnChooserSettings.Split("$")(1)

            If gridname <> grid.ID & ls_PageName Then Exit Function

            'Get the text before the string "vbNullChar" under pipe2
            '(text after the first pipe and before the second pipe)
            'Get Display Status before the 2nd pipe (visible or not visible) which is found 
            'after the first pipe
            DisplayStatus = ColumnChooserSettings.Split("|")(0).Remove(ColumnChooserSettings.Split("|")(0).LastIndexOf(",")).Split(",")

            'Get the Column Header text after the 2nd pipe
            Dim gdTemp As String = ColumnChooserSettings.Split("|")(1).Remove(ColumnChooserSettings.Split("|")(1).LastIndexOf(","))
            'Extract the header names from the gdTemp string
            Columns = gdTemp.Substring(ColumnChooserSettings.Split("|")(1).IndexOf(",") + 1).Split(",")

            Dim intCounter As Integer = 0
            Dim blnVisible As Boolean = False
            For iFormat = 0 To Columns.Length - 1
                If Columns(iFormat) = pColumnToSearch Then
                    blnVisible = DisplayStatus(iFormat)
                    Exit For
                End If
            Next
            ' Returns False when there is no stored setting, the grid name differs, the column is
            ' not listed, or parsing fails.
            Return blnVisible

        Catch excep As Exception

        End Try

    End Function

    Public Sub gp_OpenFilterWindow(ByVal FilterName As String, ByVal Page1 As Page, Optional ByVal Control_ID As String = "")
        Try
            ' Names are compared without regard to case, and an unknown name opens nothing.
            Select Case FilterName.ToUpper
                Case "ACTIVITY"
                    Page1.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "MyWin", "<script language=Javascript> var Wnd=window.open('../Filters/FilterPageActivity.aspx?Control_ID=" & Control_ID & "','FilterActivity','status=0,top=100,left=100,toolbar=0,height=600,scrollbars=1,resizable=1, width=820');Wnd.focus()</script>")
                Case "EXPENSE"
                    Page1.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "MyWin", "<script language=Javascript> var Wnd=window.open('../Filters/FilterPageExpense.aspx?Control_ID=" & Control_ID & "','FilterExpense','status=0,top=100,left=100,toolbar=0,height=600,scrollbars=1,resizable=1, width=820');Wnd.focus()</script>")
                Case "CLIENT"
                    Page1.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "MyWin", "<script language=Javascript> var Wnd=window.open('../Filters/FilterPageClient.aspx?Control_ID=" & Control_ID & "','FilterClient','status=0,top=100,left=100,toolbar=0,height=600,scrollbars=1,resizable=1, width=820');Wnd.focus()</script>")
                Case "EMPLOYEE"
                    Page1.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "MyWin", "<script language=Javascript> var Wnd=window.open('../Filters/FilterPageEmployee.aspx?Control_ID=" & Control_ID & "','FilterEmployee','status=0,top=100,left=100,toolbar=0,height=600,scrollbars=1,resizable=1, width=820');Wnd.focus()</script>")
                Case "PROJECT"
                    Page1.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "MyWin", "<script language=Javascript> var Wnd=window.open('../Filters/FilterPageProjectBI.aspx?Control_ID=" & Control_ID & "','FilterProject','status=0,top=100,left=100,toolbar=0,height=600,scrollbars=1,resizable=1, width=820');Wnd.focus()</script>")
            End Select

        Catch excep As Exception

        End Try
    End Sub

    Public Sub gp_OpenReport(ByVal ReportName As String, ByVal Session As SessionState.HttpSessionState, _
                             ByVal Page1 As Page, Optional ByVal ChangePath As Boolean = False, _
                             Optional ByVal FiltersEnabled As Boolean = False)

        ' CalledFrom and TempCalledFrom are kept only for IR and BR reports.
        If ReportName.ToUpper <> "IR" AndAlso ReportName.ToUpper <> "BR" Then
            Session("CalledFrom") = Nothing
            Session("TempCalledFrom") = Nothing
        End If
        System.Web.HttpContext.Current.Session("currentReport") = Nothing
        ' The viewer loads a report opened by name itself, not one an earlier screen left.
        Session("crReportDocument") = Nothing
        ' The session keeps the name as given; only the window name gets the GUID.
        Session("Report_Name") = ReportName
        ' Generate unique report name, so that it's IE7 compatible
        ReportName += Guid.NewGuid.ToString
        Session("ReportFromNavigator") = Not (FiltersEnabled)
        ' The appended GUID always contains "-", so this loop always runs at least once. As a
        ' result "&" and "+" are always stripped too, even though the loop test does not check for
        ' them. For example, "Aged AR (Detail)" plus a GUID becomes "AgedARDetail" followed by 32
        ' hex digits.
        While InStr(ReportName, " ") Or InStr(ReportName, "(") Or InStr(ReportName, ")") Or InStr(ReportName, "-") Or InStr(ReportName, ",")
            ReportName = Replace(ReportName, " ", "")
            ReportName = Replace(ReportName, "(", "")
            ReportName = Replace(ReportName, ")", "")
            ReportName = Replace(ReportName, "-", "")
            ReportName = Replace(ReportName, ",", "")
            ReportName = Replace(ReportName, "-", "")
            ReportName = Replace(ReportName, "&", "")
            ReportName = Replace(ReportName, "+", "")
        End While
        Dim ReportPath As String
        ' The relative path needs "../" when the calling page sits one folder below the site root.
        If ChangePath Then
            ReportPath = "../ReportCenter/Report_View.aspx"
        Else
            ReportPath = "ReportCenter/Report_View.aspx"
        End If

        Page1.ClientScript.RegisterClientScriptBlock(GetType(Page), "MyWin", "<script language=Javascript>" & " var RptWnd=window.open('" & ReportPath & "','" & ReportName & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();" & "</script>")

    End Sub

    Public Sub gp_OpenReportSelection(ByVal ModuleName As String, ByVal Session As Web.SessionState.HttpSessionState, ByVal Page1 As Page)
        Session("CurrentModule") = ModuleName
        Session("FromNavigator") = True
        ' window.opener is set to the string 'Opener' as a marker. Once it is set, later calls
        ' reuse the named 'RptsWindow', reload it and pass no size.
        Page1.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "MyWebIRpts", "<script language=Javascript>if( window.opener=='Opener'){ var NWnd=window.open('ReportCenter/MoreReports.aspx','RptsWindow','toolbar=0,scrollbars=1,resizable=1,status=1');NWnd.history.go();NWnd.focus();} else { var NWnd=window.open('ReportCenter/MoreReports.aspx','RptsWindow','toolbar=0,scrollbars=1,resizable=1,status=1,width=925px,height=600px');window.opener='Opener';NWnd.focus();}</script>")
    End Sub

    'Get the counter value for Invoice, PO and other modules. 
    'Stores, updates and returns maximum value of the given para from the Settings Table
    Public Function gf_AutoIncrement(Session As System.Web.SessionState.HttpSessionState, ByVal passedValue As String, ByVal ParamName As String, ByVal ReducebyOne As Boolean, ByVal moduleName As String) As String
        ' With On Error Resume Next a failing statement is skipped, not raised. If a lookup query
        ' fails, its result stays empty and the number is treated as unused.
        On Error Resume Next
        Dim increasedValue As Integer
        Dim curnumIncrement As Integer
        Dim curnumLeft As Integer
        Dim srchLeftBrace As Integer
        Dim srchRightBrace As Integer
        Dim curnum As String
        Dim other As String
        Dim rightother As String
        Dim leftother As String
        Dim sSetting As String

        ' Get next value for the drafts or vouchers
        If moduleName = "DRAFT" Then
            sSetting = "1000"
            sSetting = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "LASTDRAFTINVNUM", "", False, "")

            ' With no stored value the first draft number is 1001.
            If sSetting = "" Then sSetting = "1000"

            sSetting = CStr(CInt(sSetting) + 1)

            ' Loop check that the invoice number doesn't already exist
            While True
                ' Get the count of invoices and see if there are no records returned
                Dim testScalar As String = "SELECT Count(TransactionInvNum) FROM TransactionTable WHERE TransactionInvNum = '<" & sSetting & ">';"
                Dim nNumRecords As String = gf_ExecuteQueryScalar(testScalar, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                ' Draft numbers are looked up wrapped in angle brackets, so 1001 is checked as
                ' "<1001>". Each match moves on to the next number. The chosen number is then
                ' saved as the last value, so the next call starts one above it.
                If nNumRecords <> "" And nNumRecords <> "0" Then
                    sSetting = CStr(CInt(sSetting) + 1)
                Else
                    Exit While
                End If
            End While

            ' Write out the last setting
            gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "LASTDRAFTINVNUM", sSetting, False, "")

            ' Return the result (next highest value)
            gf_AutoIncrement = sSetting
            Exit Function
        End If

        gf_AutoIncrement = passedValue
        ' A blank template is returned as it is.
        If passedValue.Trim = "" Then Exit Function

        While True

            srchLeftBrace = -1
            srchRightBrace = -1
            curnumIncrement = 0

            ' Only the first "{...}" pair is used. The digits inside are the counter, and the
            ' braces stay in the returned value: "INV-{0099}-A" becomes "INV-{0100}-A", or
            ' "INV-{0098}-A" when ReducebyOne is set.
            srchLeftBrace = passedValue.IndexOf("{")

            If srchLeftBrace >= 0 Then
                srchRightBrace = passedValue.IndexOf("}", srchLeftBrace)

                If srchRightBrace > 0 And srchRightBrace > srchLeftBrace Then
                    leftother = passedValue.Substring(0, srchLeftBrace)
                    curnum = passedValue.Substring(srchLeftBrace + 1, srchRightBrace - srchLeftBrace - 1)
                    rightother = passedValue.Substring(srchRightBrace + 1)
                    curnumLeft = curnum.Length
                    If ReducebyOne Then
                        increasedValue = CInt(curnum) - 1
                    Else
                        increasedValue = CInt(curnum) + 1
                    End If

                    sSetting = CStr(increasedValue)
                    ' Zero padding keeps the original width, so "{0099}" becomes "{0100}". When
                    ' the number outgrows the width it simply gets longer: "{99}" becomes "{100}".
                    If sSetting.Length < curnumLeft Then
                        sSetting = Space(curnumLeft - sSetting.Length) + sSetting
                        sSetting = sSetting.Replace(" ", "0")
                    End If

                    gf_AutoIncrement = leftother & "{" & sSetting & "}" & rightother
                    ' The number is checked without braces, so "INV-{0100}-A" is looked up as
                    ' "INV-0100-A".
                    other = leftother & sSetting & rightother

                    ' Check if Invoice Number already exists. YES - Run the Loop again
                    '                                         NO  - Exit the Loop
                    If (moduleName = "INV" Or moduleName = "INV_NEXT") And ReducebyOne = False Then
                        Dim invoicenum As String = String.Empty
                        invoicenum = gf_ExecuteQueryScalar("SELECT TransactionInvNum FROM TransactionTable WHERE TransactionInvNum ='" & Replace(other, "'", "''") & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection))

                        If invoicenum <> "" Then
                            passedValue = gf_AutoIncrement
                        Else
                            Exit While
                        End If
                    Else
                        Exit While
                    End If
                Else
                    ' With no closing brace after the opening one, the input is returned unchanged
                    ' and no stored number is updated.
                    Exit Function
                End If
            Else
                ' With no opening brace, the input is returned unchanged and no stored number is
                ' updated.
                Exit Function
            End If
        End While
        ' Update the Last Invoice Number Setting every time an Invoice is created
        If moduleName = "INV" Then
            ' Only INV stores the result; INV_NEXT gets the same collision skipping without saving
            ' anything.
            gp_UpdateInvoiceNum(Session, moduleName, gf_AutoIncrement)
        End If

    End Function

End Module
