''' <summary>
''' Lets the supervisor choose which employees hold a paid web seat for the current product, and
''' reset a selected user's password. Page_Load checks the session and the user. It then loads
''' employees joined to WebUsers into a DataTable cached in Session("EmpDT"). The paging, page-size,
''' filter and sort handlers rebind from that table or replace it through fp_RefreshPage. After each
''' bind, fp_AddCheckboxControl wires click scripts and fp_BindGridCheckBox ticks rows whose
''' IsWebSuiteUser is -1, offset by page. Saving runs fp_UpdateWebUsers, which deletes unticked
''' seats, inserts ticked ones up to the paid count and recomputes the seat boxes.
''' </summary>
Public Class UserManagement
    Inherits System.Web.UI.Page


#Region "Web Form Designer Generated Code"

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region


    ''' <summary>
    ''' Both gate checks run on every request, postback or not, and Response.End stops the page at
    ''' either gate, so no control handler runs after it. The grid and seat boxes are built only on
    ''' the first request; later requests rely on view state and the cached table.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load, Me.Load
        ' A stored ID that differs from the current session ID is treated as an expired session.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If


        ' Only the user ID SUPERVISOR passes; any other value, including a missing one, which
        ' compares as an empty string, gets the permission message.
        If Session("gs_UserID") <> "SUPERVISOR" Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessageRoot)
            Response.End()
        End If

        If Not Page.IsPostBack Then
            fp_FillWebUserGrid()
            ' Start number 3 is the same value passed to fp_BindGridCheckBox and to the header's
            ' selectAllChk script.
            fp_AddCheckboxControl(3)
            ' The row offset is 0 because the first request always shows page 0; -1 is the column
            ' value that ticks a box.
            fp_BindGridCheckBox(CType(Session("EmpDT"), DataTable), igridWebUsers, "ichkWebUsers", "IsWebSuiteUser", 0, Page, 3, -1)

            ' A missing session figure shows as 0.
            itxtnoOfLicense.Text = IIf(Session("gvi_NumOfPaidWebUsers") Is Nothing, 0, Session("gvi_NumOfPaidWebUsers"))

            itxtNoOfAssignedUsers.Text = IIf(Session("IntAssignedUsers") Is Nothing, 0, Session("IntAssignedUsers"))

            ' Available seats are paid minus assigned, with missing values as 0: 10 paid and 7
            ' assigned gives 3, and more assigned than paid gives a negative number.
            itxtNoOfAvailableLicense.Text = CInt(IIf(Session("gvi_NumOfPaidWebUsers") Is Nothing, 0,
                                         Session("gvi_NumOfPaidWebUsers")) - IIf(Session("IntAssignedUsers") Is Nothing,
                                             0, Session("IntAssignedUsers")))

            fp_AddAttributesToControls()
            ' Items 1 and 2 take their captions from session labels; their indices are the ones
            ' fp_RefreshPage filters on.
            ddShowList.Items(1).Text = CStr(Session("gs_Employee_CusLabels_0") & " Only")
            ddShowList.Items(2).Text = CStr(Session("VNDRCustonLabel") & " Only")
        End If
    End Sub

    ''' <summary>
    ''' Only the header row is touched: its select-all box gets a script with its own client ID, the
    ''' row checkbox ID, the grid ID and start number 3.
    ''' </summary>
    Private Sub igridWebUsers_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles igridWebUsers.ItemDataBound
        If e.Item.ItemType = ListItemType.Header Then
            If e.Item.FindControl("chkSelectHeader") Is Nothing = False Then
                CType(e.Item.FindControl("chkSelectHeader"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" & CType(e.Item.FindControl("chkSelectHeader"), CheckBox).ClientID & "','ichkWebUsers','igridWebUsers',3);")

            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebinds from the cached table rather than the database, and the boxes are then reset from
    ''' that table, so ticks not yet saved on the page being left do not carry over.
    ''' </summary>
    Private Sub igridWebUsers_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles igridWebUsers.PageIndexChanged
        Try

            igridWebUsers.CurrentPageIndex = e.NewPageIndex
            igridWebUsers.SelectedIndex = -1

            igridWebUsers.DataSource = CType(Session("EmpDT"), DataTable)
            igridWebUsers.DataBind()

            igridWebUsers.SelectedIndex = -1

            fp_AddCheckboxControl(3)
            ' The row offset is page index times page size, so page 2 of a 10-row grid reads table
            ' rows 20 to 29 for its ten items.
            fp_BindGridCheckBox(CType(Session("EmpDT"), DataTable), igridWebUsers, "ichkWebUsers", "IsWebSuiteUser", igridWebUsers.CurrentPageIndex * igridWebUsers.PageSize, Page, 3, -1)

            ' Counts flagged rows in the whole cached table, not only this page, and stores the
            ' count in the session, where fp_UpdateWebUsers and fp_RefreshPage read it.
            itxtNoOfAssignedUsers.Text = CType(Session("EmpDT"), DataTable).Select("IsWebSuiteUser=-1").Length()
            Session("IntAssignedUsers") = CStr(itxtNoOfAssignedUsers.Text)
            ' Any error here, such as non-numeric text in a seat box or a missing cached table,
            ' falls into the empty Catch, and the boxes keep whatever was already set.
            itxtNoOfAvailableLicense.Text = CType(CDbl(itxtnoOfLicense.Text) - CDbl(itxtNoOfAssignedUsers.Text), String)

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Changing rows per page returns to page 0, so the page index always refers to a page that
    ''' exists at the new size.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        Dim dtTemp As DataTable
        igridWebUsers.CurrentPageIndex = 0
        igridWebUsers.PageSize = CInt(ddRows.SelectedValue)
        igridWebUsers.SelectedIndex = -1

        dtTemp = CType(Session("EmpDT"), DataTable)

        igridWebUsers.DataSource = dtTemp
        igridWebUsers.DataBind()

        igridWebUsers.SelectedIndex = -1

        fp_AddCheckboxControl(3)
        fp_BindGridCheckBox(dtTemp, igridWebUsers, "ichkWebUsers", "IsWebSuiteUser", igridWebUsers.CurrentPageIndex * igridWebUsers.PageSize, Page, 3, -1)

        ' Only the assigned box is recounted here; the available box keeps its previous value.
        itxtNoOfAssignedUsers.Text = dtTemp.Select("IsWebSuiteUser=-1").Length()

    End Sub

    ''' <summary>
    ''' The image button and the link button run the same save.
    ''' </summary>
    Private Sub ibtnSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibtnSave.Click
        fp_UpdateWebUsers(igridWebUsers)
    End Sub
    Private Sub ilnkbtnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ilnkbtnSave.Click
        fp_UpdateWebUsers(igridWebUsers)
    End Sub
    ''' <summary>
    ''' Reloads from the database with the current filter and the default sort; fp_RefreshPage also
    ''' stores the table in the session, so this assignment stores the same object again.
    ''' </summary>
    Private Sub ibtnRefresh_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibtnRefresh.Click
        Session("EmpDT") = fp_RefreshPage()
    End Sub
    Private Sub ilnkbtnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ilnkbtnRefresh.Click
        Session("EmpDT") = fp_RefreshPage()
    End Sub

    ''' <summary>
    ''' Drops the cached table and count so the next visit reloads from the database, then leaves
    ''' through the client-side LogoutNavigator script.
    ''' </summary>
    Private Sub ibtnReturn_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibtnReturn.Click
        Session.Remove("EmpDT")
        Session.Remove("IntAssignedUsers")
        MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.UserManagement), "Alert Message", "<script language=Javascript> LogoutNavigator(false); </script>")

    End Sub
    Private Sub ilnkbtnReturn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ilnkbtnReturn.Click
        Session.Remove("EmpDT")
        Session.Remove("IntAssignedUsers")
        MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.UserManagement), "Alert Message", "<script language=Javascript> LogoutNavigator(false); </script>")
    End Sub
    Protected Sub ddShowList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddShowList.SelectedIndexChanged
        Session("EmpDT") = fp_RefreshPage()

    End Sub

    ''' <summary>
    ''' Selecting a row opens the password panel and disables the top panel and the grid, so the
    ''' selection stays fixed while lp_ChangePassword reads SelectedItem.
    ''' </summary>
    Private Sub igridWebUsers_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles igridWebUsers.SelectedIndexChanged
        pnlTop.Enabled = False
        igridWebUsers.Enabled = False
        pnlMiddle.Style("display") = "block"
    End Sub

    ''' <summary>
    ''' Clicking the same column again flips between ASC and DESC, and a new column always starts at
    ''' ASC: clicking EmpLName, EmpLName, then LoginID gives EmpLName ASC, EmpLName DESC, then
    ''' LoginID ASC.
    ''' </summary>
    Private Sub igridWebUsers_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles igridWebUsers.SortCommand
        Dim strSort As String = String.Empty

        If Session("UMLastSortField") = e.SortExpression.ToString Then
            If Session("UMLastSortOrder") = "ASC" Then
                strSort = e.SortExpression.ToString & " DESC"
                Session("UMLastSortOrder") = "DESC"
            Else
                strSort = e.SortExpression.ToString & " ASC"
                Session("UMLastSortOrder") = "ASC"
            End If
        Else
            strSort = e.SortExpression.ToString & " ASC"
            Session("UMLastSortOrder") = "ASC"
        End If
        ' The returned table is not kept here because fp_RefreshPage stores it in the session
        ' itself; the field is saved after the refresh so the next click compares against it.
        fp_RefreshPage(strSort)
        Session("UMLastSortField") = e.SortExpression.ToString
    End Sub

    ''' <summary>
    ''' Reverses the locking done when a row was selected.
    ''' </summary>
    Private Sub btnCancelPassword_Click(sender As System.Object, e As System.EventArgs) Handles btnCancelPassword.Click
        pnlTop.Enabled = True
        igridWebUsers.Enabled = True
        pnlMiddle.Style("display") = "none"
    End Sub

    Private Sub btnSavePassword_Click(sender As System.Object, e As System.EventArgs) Handles btnSavePassword.Click
        ' The panel stays open when validation fails, so the user can correct the entries.
        If fp_ValidateNewPassword() Then
            lp_ChangePassword()
            pnlTop.Enabled = True
            igridWebUsers.Enabled = True
            pnlMiddle.Style("display") = "none"

        End If
    End Sub

    ''' <summary>
    ''' Points the help link at the page's help topic through the client DisplayHelp script.
    ''' </summary>
    Private Sub fp_AddAttributesToControls()
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/manage_web_users.htm',true)")
    End Sub
    ''' <summary>
    ''' Builds the first employee list, with one row per employee whose IsSub is not -1, and stores
    ''' the table and the assigned-seat count in the session.
    ''' </summary>
    Private Sub fp_FillWebUserGrid(Optional ByVal intCurrentPage As Int16 = 0)
        ''' This function will construct the Query String, ExecuteDataTable and Bind the DataTable to the Igrid

        Dim dtEmployee As DataTable
        Dim strQuery As String = String.Empty
        Dim oCmd As OleDb.OleDbCommand

        If UCase(Session("gs_DataProvider")) = "SQL" Then
            strQuery = "SELECT Employee.EmployeeID, Max(Employee.EmpLName) AS EmpLName, " & _
                            "Max(Employee.EmpFName) AS EmpFName, Max(Employee.LoginID) AS LoginID, "

            ' MIN over the joined WebUsers rows gives -1 when any of the employee's rows is for
            ' this product, since -1 is below 0; an employee with no WebUsers row gets 0 from the
            ' null ProductID.
            strQuery += "MIN(CASE WHEN WebUsers.ProductID = '" & Session("ProdCode") & "' THEN - 1 ELSE 0 END) AS IsWebSuiteUser "

            strQuery = strQuery & "FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID = Employee.EmployeeID " & _
                                    "WHERE Employee.IsSub <> -1  " & _
                                    "GROUP BY Employee.EmployeeID "
        Else
            strQuery = "SELECT Employee.EmployeeID, Max(Employee.EmpLName) AS EmpLName, " & _
                            "Max(Employee.EmpFName) AS EmpFName, Max(Employee.LoginID) AS LoginID, "

            ' The Access form uses IIf with True and False; Min picks True for the same reason, as
            ' Access stores True as -1.
            strQuery += "Min(IIf(WebUsers.ProductID='" & Session("ProdCode") & "',True,False)) AS IsWebSuiteUser "

            strQuery = strQuery & "FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID = Employee.EmployeeID " & _
                                    "WHERE Employee.IsSub <> -1  " & _
                                    "GROUP BY Employee.EmployeeID;"
        End If


        dtEmployee = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), strQuery, intCurrentPage, 10, CType(Session("MaximumRecords"), Integer), True)

        'Get the Assigned Web Users...
        strQuery = "SELECT COUNT(WebUsers.EmployeeID) FROM WebUsers WHERE (WebUsers.ProductID='" & _
                       Session("ProdCode") & "');"

        ' The count covers every WebUsers row for the product, so it can exceed the number of grid
        ' rows, which leave out employees with IsSub = -1.
        oCmd = New OleDb.OleDbCommand
        oCmd.CommandType = CommandType.Text
        oCmd.CommandText = strQuery
        oCmd.Connection = CType(Session("cnGlobal"), OleDb.OleDbConnection)
        ' ExecuteScalar returns the first column of the first row, which is the count itself.
        Session("IntAssignedUsers") = oCmd.ExecuteScalar()

        If Not oCmd Is Nothing Then
            oCmd = Nothing
        End If

        igridWebUsers.DataSource = dtEmployee
        igridWebUsers.DataBind()

        ' Session.Add replaces any earlier EmpDT entry under the same key.
        Session.Add("EmpDT", dtEmployee)

    End Sub

    ''' <summary>
    ''' Attaches chkWebUser, with the box's client ID, to the checkbox of each row on the current
    ''' page.
    ''' </summary>
    Private Sub fp_AddCheckboxControl(ByVal CtrlStartCount As Int16)
        '''This function will assign the Javascripts for check box select
        Dim chkBox As CheckBox
        Dim iCount As Integer
        Dim intCount As Integer
        Dim strNumber As String = String.Empty
        Dim strControlName As String = String.Empty

        iCount = igridWebUsers.Items.Count

        ' The loop runs to Items.Count inclusive; on that extra pass the If yields Nothing, so
        ' Items is never indexed past its end and no script is added.
        For intCount = 0 To iCount
            ' Numbers below 10 are zero-padded: row 0 with start 3 gives 03, and row 7 gives 10.
            If intCount + CtrlStartCount < 10 Then
                strNumber = "0" & CStr(intCount + CtrlStartCount)
            Else
                strNumber = CStr(intCount + CtrlStartCount)
            End If

            strControlName = "igridWebUsers" & "$" & "ctl" & strNumber & "$" & "ichkWebUsers"
            ' The row's own box: Mono numbers grid rows (ctlNN) one lower than the name built above.
            chkBox = CType(If(intCount < iCount, igridWebUsers.Items(intCount).FindControl("ichkWebUsers"), Nothing), CheckBox)


            If chkBox Is Nothing = False Then
                chkBox.Attributes.Add("onclick", "javascript:chkWebUser('" & chkBox.ClientID & "')")
            End If

        Next

    End Sub

    ''' <summary>
    ''' Saves the current page's ticks and works only on rows of the visible page, so employees on
    ''' other pages keep their stored seats. It deletes WebUsers rows for unticked employees that
    ''' were flagged, inserts rows for ticked employees that lack one while seats remain, and fills
    ''' in blank login IDs. It then reloads the table and recomputes the seat boxes.
    ''' </summary>
    Private Sub fp_UpdateWebUsers(ByRef Grid As System.Web.UI.WebControls.DataGrid)
        Dim stri As Integer
        Dim strj As Integer
        Dim i As Integer
        Dim k As Integer
        Dim m As Integer
        Dim CurrentRow As DataRow
        Dim DT As DataTable
        Dim DR As DataRow()
        Dim DataGridItem As DataGridItem

        Dim chkBox As CheckBox
        ' A missing paid-seat value converts to 0, which makes every insert hit the seat limit.
        Dim intselectedUsers As Integer = Session("gvi_NumOfPaidWebUsers")
        Dim intassignedUsers As Integer = Session("IntAssignedUsers")
        Dim CurrentCommand As OleDb.OleDbCommand
        ' The arrays are sized to the page's item count as an upper bound and trimmed after the
        ' scan.
        Dim stringCheckUser() As String = New String(Grid.Items.Count - 1) {}
        Dim strCheckEDUser(), strUnCheckChkEDUser(), strUnCheckEDUser(), strUnCheckChkUser() As String
        Dim strTempquery, strSQl As String
        Dim strUnCheckUser() As String = New String(Grid.Items.Count - 1) {}

        strUnCheckEDUser = New String(Grid.Items.Count - 1) {}
        strUnCheckChkUser = New String(Grid.Items.Count - 1) {}
        strUnCheckChkEDUser = New String(Grid.Items.Count - 1) {}
        strCheckEDUser = New String(Grid.Items.Count - 1) {}


        For Each DataGridItem In Grid.Items

            ' The checkbox is the second control of the first cell. Cells(1) holds the EmployeeID,
            ' and the Cells(4) text has &nbsp; stripped, so an empty cell reads as blank and later
            ' triggers a LoginID update.
            chkBox = CType(DataGridItem.Cells(0).Controls(1), CheckBox)

            If chkBox.Checked = True Then
                stringCheckUser(stri) = DataGridItem.Cells(1).Text
                strCheckEDUser(stri) = CType(DataGridItem.Cells(4).Text.Replace("&nbsp;", ""), String)
                stri = stri + 1
            ElseIf chkBox.Checked = False Then
                strUnCheckUser(strj) = DataGridItem.Cells(1).Text

                strj = strj + 1
            End If

        Next

        ' ReDim to count - 1 leaves an empty array when nothing matched; no ticked rows gives
        ' stringCheckUser(-1), which has length 0.
        ReDim Preserve stringCheckUser(stri - 1)
        ReDim Preserve strCheckEDUser(stri - 1)
        ReDim Preserve strUnCheckUser(strj - 1)


        DT = CType(Session("EmpDT"), DataTable)
        strSQl = String.Empty
        ' Only unticked employees that the cached table flags as -1 become deletion targets;
        ' unticked rows that never had a seat are ignored.
        For Each CurrentRow In DT.Rows
            For k = 0 To strUnCheckUser.Length - 1
                If strUnCheckUser(k) = CurrentRow("EmployeeID") And CurrentRow("IsWebSuiteUser") = -1 Then

                    strUnCheckChkUser(m) = strUnCheckUser(k)
                    m = m + 1
                    Exit For
                End If
            Next k

        Next
        ReDim Preserve strUnCheckChkUser(m - 1)
        CurrentCommand = New OleDb.OleDbCommand
        CurrentCommand.CommandType = CommandType.Text
        CurrentCommand.Connection = CType(Session("cnGlobal"), OleDb.OleDbConnection)

        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ' OleDb binds ? markers by position, so the product code parameter is added before the
            ' ID markers that follow it in the text.
            strSQl = "DELETE FROM WebUsers WHERE ProductID=? AND " & " EmployeeID IN ("
        Else
            strSQl = "DELETE WebUsers.EmployeeID FROM WebUsers WHERE ProductID=? AND " & " EmployeeID IN ("

        End If
        CurrentCommand.Parameters.AddWithValue("?", CStr(Session("ProdCode") & ""))

        ' One ID gives IN (?), and several give one marker per ID: three IDs build IN (?,?,?) with
        ' four parameters in all. None runs no delete.
        If strUnCheckChkUser.Length = 1 And strUnCheckChkUser.Length > 0 Then
            strSQl = strSQl & "?);"
            CurrentCommand.Parameters.AddWithValue("?", strUnCheckChkUser(0))

            CurrentCommand.CommandText = strSQl
            CurrentCommand.ExecuteScalar()
        ElseIf strUnCheckChkUser.Length = 0 Then

        Else

            For i = 0 To strUnCheckChkUser.Length - 2
                strSQl = strSQl & "?,"
                CurrentCommand.Parameters.AddWithValue("?", strUnCheckChkUser(i))
            Next i
            strSQl = strSQl & "?)"
            CurrentCommand.Parameters.AddWithValue("?", strUnCheckChkUser(strUnCheckChkUser.Length - 1))

            CurrentCommand.CommandText = strSQl
            CurrentCommand.ExecuteScalar()

        End If

        k = 0
        i = 0

        strTempquery = "SELECT WebUsers.EmployeeID FROM WebUsers WHERE WebUsers.ProductID='" & _
                        Session("ProdCode") & "';"

        ' Reads the seats left after the delete, so seats freed on this save count toward the
        ' limit below.
        Dim dtUser As DataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), strTempquery, 0, 10, CType(Session("MaximumRecords"), Integer), True)

        ' With no rows left, every ticked employee is a candidate; otherwise only ticked IDs
        ' missing from dtUser are.
        If dtUser.Rows.Count <> 0 Then
            For k = 0 To stringCheckUser.Length - 1
                ' The Select does not use CurrentRow, so every pass gives the same answer: a
                ' missing ID is recorded once before Exit For, and an ID that is present repeats
                ' the same check for each row and is skipped.
                For Each CurrentRow In dtUser.Rows
                    strSQl = "EmployeeID='" & stringCheckUser(k) & "'"
                    DR = dtUser.Select(strSQl)
                    If DR.Length = 0 Then
                        strUnCheckEDUser(i) = stringCheckUser(k)
                        strUnCheckChkEDUser(i) = strCheckEDUser(k)
                        i = i + 1
                        Exit For
                    End If

                Next
            Next

            ReDim Preserve strUnCheckEDUser(i - 1)
            ReDim Preserve strUnCheckChkEDUser(i - 1)
        Else
            strUnCheckEDUser = stringCheckUser
            strUnCheckChkEDUser = strCheckEDUser
        End If

        ' dtUser.Rows.Count + i is the number of seats held before this insert. With 10 paid, 8
        ' existing and 3 candidates, i = 0 and i = 1 insert, while i = 2 reaches 10, shows the
        ' alert and stops.
        For i = 0 To strUnCheckEDUser.Length - 1
            ' As in the employee and vendor editors, no web user is added past the paid seats.
            If dtUser.Rows.Count + i >= intselectedUsers Then
                Alert.Show("Status: You Cannot Mark Employee as BillQuick Web User as You have already assigned All Paid Users.", "alert")
                Exit For
            End If
            strTempquery = "INSERT INTO WebUsers (EmployeeID,ProductID) VALUES (?,?);"
            ' The command still holds the delete parameters, so they are cleared before each
            ' insert binds the ID and then the product, in VALUES order.
            CurrentCommand.Parameters.Clear()
            CurrentCommand.Parameters.AddWithValue("?", strUnCheckEDUser(i))
            CurrentCommand.Parameters.AddWithValue("?", CStr(Session("ProdCode") & ""))
            CurrentCommand.CommandText = strTempquery
            CurrentCommand.ExecuteScalar()
            ' An employee whose login cell was blank gets the value gf_ValidateID returns for its
            ' EmployeeID, written with any quotes doubled.
            If strUnCheckChkEDUser(i) = "" Then
                Dim strReturnID As String = gf_ValidateID("Employee", "LoginID", 50, strUnCheckEDUser(i) & "", CType(Session("cnGlobal"), OleDb.OleDbConnection), False, "")
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), "UPDATE Employee SET LoginID = '" & Replace(strReturnID, "'", "''") & "' WHERE EmployeeID='" & Replace(strUnCheckEDUser(i), "'", "''") & "';")
            End If

        Next
        ' A filtered view reloads through fp_RefreshPage, which also rebinds the grid; the
        ' all-employees view only replaces the cached table here.
        If (Me.ddShowList.SelectedIndex <> 0) Then
            Session("EmpDT") = fp_RefreshPage()
        Else

            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' Putting the product test in the join keeps every employee, while only a row for
                ' this product sets the flag to -1.
                strTempquery = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, Employee.LoginID, " & _
                                "(CASE WHEN WebUsers.ProductID = '" & Session("ProdCode") & _
                                "' THEN - 1 ELSE 0 END) AS IsWebSuiteUser " & _
                                "FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID = Employee.EmployeeID " & _
                                "AND WebUsers.ProductID='" & Session("ProdCode") & "' ORDER BY Employee.EmployeeID "
            Else
                ' The Access form keeps, through WHERE, rows for this product and employees with
                ' no WebUsers row at all.
                strTempquery = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, Employee.LoginID, " & _
                                "iif(WebUsers.ProductID='" & Session("ProdCode") & "',true,false) AS IsWebSuiteUser " & _
                                "FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID=Employee.EmployeeID " & _
                                "WHERE  (WebUsers.ProductID='" & Session("ProdCode") & "' OR WebUsers.ProductID IS NULL);"
            End If

            DT = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), strTempquery, 0, 10, CType(Session("MaximumRecords"), Integer), True)

            Session("EmpDT") = DT
        End If

        DT = CType(Session("EmpDT"), DataTable)
        ' Seat figures are recounted from the reloaded table, and an empty text counts as 0: 10
        ' licenses and 9 flagged rows show 1 available.
        itxtNoOfAssignedUsers.Text = CType(DT.Select("IsWebSuiteUser=-1").Length(), String)
        Session("IntAssignedUsers") = IIf(itxtNoOfAssignedUsers.Text = "", 0, CStr(itxtNoOfAssignedUsers.Text))
        itxtNoOfAvailableLicense.Text = CType((IIf(itxtnoOfLicense.Text = "",
                                              0,
                                              itxtnoOfLicense.Text) - IIf(itxtNoOfAssignedUsers.Text = "",
                                                                          0,
                                                                          itxtNoOfAssignedUsers.Text)), String)

        stringCheckUser = Nothing
        strUnCheckEDUser = Nothing
        strUnCheckUser = Nothing
        strUnCheckChkUser = Nothing
        strSQl = Nothing
        chkBox = Nothing
        CurrentRow = Nothing
        DT = Nothing
        DR = Nothing

        If Not CurrentCommand Is Nothing Then CurrentCommand.Dispose()

        ' Records the change under the current user ID in the event log file.
        WriteToEventLogFile(Session("gs_UserID").ToString(), "Settings", "Modify", "User Management")


    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the database for the ddShowList filter and a sort string, stores the
    ''' table in Session("EmpDT") and returns it. It always returns to page 0 with the page size
    ''' taken from ddRows.
    ''' </summary>
    Private Function fp_RefreshPage(Optional ByVal strSortOrder As String = "EmployeeID ASC") As DataTable
        '''This Refresh Function is used to filter the records based on selected text and sort criteria

        Dim strSortBy As String = String.Empty
        Dim dtFilter As DataTable
        dtFilter = Nothing
        Dim strSQL As String = String.Empty

        igridWebUsers.CurrentPageIndex = 0
        igridWebUsers.PageSize = CInt(ddRows.SelectedValue)
        igridWebUsers.SelectedIndex = -1

        ' Only strings that pass fp_IsValidSortOrder are joined into ORDER BY; anything else
        ' becomes EmployeeID ASC.
        If Not fp_IsValidSortOrder(strSortOrder) Then
            strSortOrder = "EmployeeID ASC"
        End If

        ' Sorting on the flag orders by WebUsers.ProductID instead. Substring(15) skips the 14
        ' letters of IsWebSuiteUser plus the space, so "IsWebSuiteUser DESC" gives ORDER BY
        ' WebUsers.ProductID DESC.
        If InStr(strSortOrder, "IsWebSuiteUser") > 0 Then
            strSortBy = "ORDER BY WebUsers.ProductID " & strSortOrder.Substring(15)
        Else
            strSortBy = "ORDER BY Employee." & strSortOrder
        End If

        ' Index 3 keeps only employees with a row for this product, so every row it shows is
        ' flagged.
        If ddShowList.SelectedIndex = 3 Then
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                strSQL = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, Employee.LoginID, " & _
                 "(CASE WHEN WebUsers.ProductID = '" & Session("ProdCode") & "' THEN - 1 " & _
                 "ELSE 0 END) AS IsWebSuiteUser FROM WebUsers " & _
                 "RIGHT JOIN Employee ON WebUsers.EmployeeID = Employee.EmployeeID WHERE WebUsers.ProductID = '" & _
                 Session("ProdCode") & "'" & strSortBy
            Else
                strSQL = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, Employee.LoginID, " & _
                        "iif(WebUsers.ProductID='" & Session("ProdCode") & "',true,false) " & _
                        "AS IsWebSuiteUser FROM WebUsers RIGHT JOIN Employee ON " & _
                        "WebUsers.EmployeeID=Employee.EmployeeID WHERE " & _
                        "WebUsers.ProductID='" & Session("ProdCode") & "'" & strSortBy
            End If
        ElseIf ddShowList.SelectedIndex = 2 Then
            ' Index 2 keeps employees with IsSub = -1, index 1 keeps the others, and index 0
            ' applies no IsSub filter.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                strSQL = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, Employee.LoginID, " & _
                         "(CASE WHEN WebUsers.ProductID = '" & Session("ProdCode") & "' THEN - 1 " & _
                         "ELSE 0 END) AS IsWebSuiteUser FROM WebUsers " & _
                         "RIGHT JOIN Employee ON WebUsers.EmployeeID = Employee.EmployeeID AND " & _
                         " (WebUsers.ProductID='" & Session("ProdCode") & _
                         "') WHERE Employee.IsSub = -1 " & strSortBy
            Else
                strSQL = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, Employee.LoginID, " & _
                       "iif(WebUsers.ProductID='" & Session("ProdCode") & "',true,false) " & _
                       "AS IsWebSuiteUser FROM WebUsers RIGHT JOIN Employee ON " & _
                       "WebUsers.EmployeeID=Employee.EmployeeID WHERE " & _
                       " (WebUsers.ProductID='" & Session("ProdCode") & _
                       "' OR WebUsers.Misc1 IS NULL) AND Employee.IsSub = -1 " & strSortBy
            End If
        ElseIf ddShowList.SelectedIndex = 1 Then
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                strSQL = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, Employee.LoginID, " & _
                         "(CASE WHEN WebUsers.ProductID = '" & Session("ProdCode") & "' THEN - 1 " & _
                         "ELSE 0 END) AS IsWebSuiteUser FROM WebUsers " & _
                         "RIGHT JOIN Employee ON WebUsers.EmployeeID = Employee.EmployeeID AND " & _
                         " (WebUsers.ProductID='" & Session("ProdCode") & _
                         "') WHERE Employee.IsSub <> -1 " & strSortBy

            Else
                strSQL = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, Employee.LoginID, " & _
                           "iif(WebUsers.ProductID='" & Session("ProdCode") & "',true,false) " & _
                           "AS IsWebSuiteUser FROM WebUsers RIGHT JOIN Employee ON " & _
                           "WebUsers.EmployeeID=Employee.EmployeeID WHERE " & _
                           " (WebUsers.ProductID='" & Session("ProdCode") & _
                           "' OR WebUsers.ProductID IS NULL) AND Employee.IsSub <> -1 " & strSortBy
            End If

        ElseIf ddShowList.SelectedIndex = 0 Then
            ' The SQL form puts the product test in the join, so employees without a WebUsers row
            ' still appear, unflagged.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                strSQL = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, Employee.LoginID, " & _
                         "(CASE WHEN WebUsers.ProductID = '" & Session("ProdCode") & "' THEN - 1 " & _
                         "ELSE 0 END) AS IsWebSuiteUser FROM WebUsers " & _
                         "RIGHT JOIN Employee ON WebUsers.EmployeeID = Employee.EmployeeID AND " & _
                         " (WebUsers.ProductID='" & Session("ProdCode") & _
                         "') " & strSortBy

            Else
                strSQL = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, Employee.LoginID, " & _
                           "iif(WebUsers.ProductID='" & Session("ProdCode") & "',true,false) " & _
                           "AS IsWebSuiteUser FROM WebUsers RIGHT JOIN Employee ON " & _
                           "WebUsers.EmployeeID=Employee.EmployeeID WHERE " & _
                           " (WebUsers.ProductID='" & Session("ProdCode") & _
                           "' OR WebUsers.ProductID IS NULL) " & strSortBy
            End If
        End If

        dtFilter = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), strSQL, 0, 10, CType(Session("MaximumRecords"), Integer), True)

        Session("EmpDT") = dtFilter

        igridWebUsers.DataSource = dtFilter
        igridWebUsers.DataBind()

        igridWebUsers.SelectedIndex = -1
        fp_AddCheckboxControl(3)
        ' The row offset is 0 because the grid was just reset to page 0.
        fp_BindGridCheckBox(dtFilter, igridWebUsers, "ichkWebUsers", "IsWebSuiteUser", igridWebUsers.CurrentPageIndex * igridWebUsers.PageSize, Page, 3, -1)

        itxtNoOfAssignedUsers.Text = dtFilter.Select("IsWebSuiteUser=-1").Length()

        fp_RefreshPage = dtFilter
        itxtnoOfLicense.Text = CType(Session("gvi_NumOfPaidWebUsers"), String)
        ' Available seats are computed from the session figures: 10 paid and 7 assigned gives 3.
        itxtNoOfAvailableLicense.Text = CType(CInt(Session("gvi_NumOfPaidWebUsers") - Session("IntAssignedUsers")), String)

    End Function

    ''' <summary>
    ''' Accepts exactly a listed column name, one space, and ASC or DESC, case-sensitive: "EmpLName
    ''' DESC" passes, while "EmpLName desc", "EmpLName  ASC" with two spaces, or an empty string
    ''' fail.
    ''' </summary>
    Private Function fp_IsValidSortOrder(ByVal strSortOrder As String) As Boolean
        If strSortOrder Is Nothing Then Return False
        Dim strParts() As String = strSortOrder.Split(" "c)
        If strParts.Length <> 2 Then Return False
        If Array.IndexOf(New String() {"EmployeeID", "EmpLName", "EmpFName", "LoginID", "IsWebSuiteUser"}, strParts(0)) < 0 Then Return False
        Return strParts(1) = "ASC" OrElse strParts(1) = "DESC"
    End Function

    Private Sub fp_SetControlSize()

        itxtNoOfAssignedUsers.Style.Add("width", "70px")
        itxtNoOfAvailableLicense.Style.Add("width", "70px")
        itxtnoOfLicense.Style.Add("width", "70px")
    End Sub

    ''' <summary>
    ''' Clears the cached table and count so a later visit reloads from the database, then redirects
    ''' to the home page.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        Session.Remove("EmpDT")
        Session.Remove("IntAssignedUsers")
        MaintainScrollPositionOnPostBack = False
        Response.Redirect("Default.aspx")
    End Sub

    ''' <summary>
    ''' Sets each grid item's box from the table column, where intRowNo is the table row of the
    ''' first item, so item n reads row intRowNo + n. Zero or null unticks, a value equal to ColVal
    ''' ticks, and any other value leaves the box as it is. An error, such as a row past the end of
    ''' the table, is swallowed and ends the pass.
    ''' </summary>
    Sub fp_BindGridCheckBox(ByVal _Datatable As DataTable, ByRef gridName As DataGrid, ByVal chkBoxName As String, ByVal column_name As String, ByVal intRowNo As Int16, ByVal CurrentPAGE As Page, ByVal CtrlStartCount As Int16, ByVal ColVal As String)
        'This procedure is used to Check the Checkbox IF both the value is true and empty checkbox for false 
        Dim strCtrlNumber As String
        Dim chkBindGridCheckBox As CheckBox

        Dim iRowCount As Integer
        Dim lonColumnValue As Object

        Dim intRowCnt As Integer

        Dim lonCtrlCount As Integer

        Try

            iRowCount = _Datatable.Rows.Count

            Dim strControlName As String = String.Empty
            Dim pageObj As Page = CurrentPAGE
            strCtrlNumber = String.Empty
            For intRowCnt = intRowNo To intRowNo + gridName.Items.Count - 1

                If lonCtrlCount + CtrlStartCount < 10 Then
                    strCtrlNumber = "0" & CStr(lonCtrlCount + CtrlStartCount)
                Else
                    strCtrlNumber = CStr(lonCtrlCount + CtrlStartCount)
                End If

                strControlName = gridName.ID & "$" & "ctl" & strCtrlNumber & "$" & chkBoxName
                chkBindGridCheckBox = CType(gridName.Items(lonCtrlCount).FindControl(chkBoxName), CheckBox)
                lonColumnValue = _Datatable.Rows(intRowCnt)(column_name)
                If IsDBNull(lonColumnValue) OrElse lonColumnValue = 0 Then
                    If chkBindGridCheckBox Is Nothing = False Then
                        chkBindGridCheckBox.Checked = False
                    End If
                ElseIf lonColumnValue = ColVal Then
                    If chkBindGridCheckBox Is Nothing = False Then
                        chkBindGridCheckBox.Checked = True
                    End If
                End If

                lonCtrlCount = lonCtrlCount + 1
            Next

        Catch ex As Exception

        End Try
    End Sub

    Private Function fp_ValidateNewPassword() As Boolean
        ' A password made only of spaces counts as blank.
        If txtNewPwd.Text.Trim = "" Then
            Alert.Show("Password cannot be blank. Please enter a valid password.", "alert")
            txtNewPwd.Focus()

            Return False
        End If


        ' The comparison is not trimmed, so surrounding spaces count; on a mismatch both boxes are
        ' cleared so the pair is typed again.
        If txtNewPwd.Text <> txtConfirmPwd.Text Then
            Alert.Show("The 'New Password' and 'Confirm New Password' values are not matching.", "alert")
            txtNewPwd.Text = ""
            txtConfirmPwd.Text = ""
            txtNewPwd.Focus()

            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Writes the encrypted new password into the module-0 security settings of the selected user,
    ''' keeping any settings text that follows the password.
    ''' </summary>
    Private Sub lp_ChangePassword()

        Dim strEncryptedPassword As String
        Dim strSecurityPwd As String = ""
        Dim strScreenPwd As String
        Dim intLoc As Integer
        Dim intlen As Integer
        Dim strRemainingPwd As String
        Dim strUserID As String = ""
        ' The login cell is preferred; a blank cell or &nbsp; falls back to the EmployeeID in
        ' Cells(1).
        If igridWebUsers.SelectedItem.Cells(4).Text <> "" And igridWebUsers.SelectedItem.Cells(4).Text <> "&nbsp;" Then
            strUserID = igridWebUsers.SelectedItem.Cells(4).Text
        Else
            strUserID = igridWebUsers.SelectedItem.Cells(1).Text
        End If
        Try

            strSecurityPwd = gf_GetSecuritySettings(0, strUserID, CType(Session("cnGlobal"), OleDb.OleDbConnection), False, False)
            If strSecurityPwd.Trim <> "" Then


                ' Everything from the first | on is kept: "abc|x|y" gives index 3, length 4 and
                ' "|x|y", which is appended after the new encrypted password. With no | or no
                ' stored settings, only the encrypted password is written.
                intLoc = strSecurityPwd.IndexOf("|")

                If intLoc <> -1 Then
                    intlen = strSecurityPwd.Length - intLoc
                    strRemainingPwd = strSecurityPwd.Substring(intLoc, intlen)
                Else
                    strRemainingPwd = ""
                End If

            Else
                strRemainingPwd = ""
            End If

            strEncryptedPassword = DoEncrypt(txtNewPwd.Text)

            strScreenPwd = strEncryptedPassword & strRemainingPwd

            Dim strSqlStmt1 As String = "UPDATE SecurityTable SET Settings='" & Replace(strScreenPwd, "'", "''") & _
                                        "' WHERE ModuleID=0 AND EmployeeID='" & Replace(strUserID, "'", "''") & "';"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), strSqlStmt1)
            ' The session copy is updated only when the supervisor changes their own password.
            If strUserID = CStr(Session("gs_UserID")) Then Session("gs_UserPassword") = txtNewPwd.Text
            Alert.Show("Password changed successfully.", "alert")
            WriteToEventLogFile(Session("gs_UserID").ToString(), "Settings", "Modify", "Password Change")

        Catch ex As Exception
            ' Any failure, in the lookup, the encryption or the update, shows this message, and
            ' the panel is still closed by the caller.
            Alert.Show("Password could not be changed. Please try again.", "alert")
        End Try


    End Sub

End Class
