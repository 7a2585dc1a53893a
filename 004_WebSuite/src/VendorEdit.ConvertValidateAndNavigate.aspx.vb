' Backs a vendor edit page: it converts the current vendor into an employee after checking names
' and any linked bills or purchase orders, checks custom fields by type, turns a security string
' into Session permission flags, and pages through vendors. Every query goes through the OleDb
' connection kept in Session("cnGlobal"). Session("txtEmpID") holds the current ID; it is set by
' lnkSave_Click and read by the conversion and task code. Paging keeps its position in
' ViewState("rowIndex") and reads a Session hashtable. Messages are registered under the key
' "Alert Message", and ASP.NET emits only the first block registered under a given type and key
' per request.
Imports Microsoft.VisualBasic
#Region " Namespaces "
Imports System
Imports System.Collections
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Web.UI
Imports System.Web.UI.WebControls
#End Region

Partial Public Class Vendor_VendorEdit
    Inherits System.Web.UI.Page

#Region "  Global Variables  "

#End Region

#Region " fp_ValidateRequiredFields() "
    ''' <summary>
    ''' Returns False and shows one alert when the ID, the first name or the last name is blank.
    ''' Only the ID is trimmed, so a name made only of spaces passes.
    ''' </summary>
    Private Function ff_GeneralRequiredFieldsExists() As Boolean
        If Trim(txtEmpID.Text) = "" Or txtEmpFName.Text = "" Or txtEmpLName.Text = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> alert('Employee ID ,Last Name, First Name are required field and cannot be left blank.'); </script>")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns True when Project has no row for Session("txtEmpID"), because ExecuteScalar gives
    ''' Nothing when no row matches. Session("txtEmpID") must be set before the call. Single quotes
    ''' are doubled so the ID stays inside its SQL literal.
    ''' </summary>
    Private Function ff_IsEmpAssociatedWithProj() As Boolean
        Dim lscmd As OleDbCommand
        Dim lstrSql As String = String.Empty
        lstrSql = "SELECT EmployeeID FROM Project WHERE  EmployeeID = '" & Replace(CStr(Session("txtEmpID")), "'", "''") & "';"
        lscmd = New OleDbCommand(lstrSql, CType(Session("cnGlobal"), OleDbConnection))
        If lscmd.ExecuteScalar = Nothing Then
            Return True
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> alert('Employee ID Associated with Project. Cant be set to Inactive.'); </script>")
            Return False
        End If
    End Function
#End Region

    ''' <summary>
    ''' Copies the form's ID into Session before saving, so that code reading Session("txtEmpID")
    ''' later sees the value now on the form.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Session("txtEmpID") = txtEmpID.Text
        fp_SaveRecord()

    End Sub


    ''' <summary>
    ''' Stops at the first failed check and writes nothing until every check passes. It then updates
    ''' Employee, relabels linked files and to-do rows, clears group detail rows and calls the group
    ''' rebuild. The method opens no transaction, so statements that already ran stay applied if a
    ''' later one throws. The outer Catch turns any such exception into the failure alert.
    ''' </summary>
    Protected Sub lnkCovertToEmp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCovertToEmp.Click
        Try
            Dim lsCmd As OleDbCommand
            Dim lsSQL As String
            lsSQL = String.Empty
            ' Compared without trimming, so an ID made only of spaces gets past this check.
            If txtEmpID.Text = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> alert('Please select a record before converting it to Employee.'); </script>")
            Else
                'Conditions to be satisfied before a vebdor as converted into an employee.
                ' The name checks read the name text boxes, whose values are written below. The bill
                ' and order checks use the text box. An empty name stops
                ' conversion before anything is written.
                If txtEmpFName.Text = "" Then
                    ' Both name checks show the same message and leave through Exit Sub, which
                    ' still passes through the Try.
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> alert('First Name and Last Name are required for conversion.'); </script>")
                    Exit Sub
                End If
                If txtEmpLName.Text = "" Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> alert('First Name and Last Name are required for conversion.'); </script>")
                    Exit Sub
                End If

                'conditions added TO check whether the vendor used in a Purchase Order/Vendor Bills.
                lsSQL = "SELECT VendorID FROM VendorBill  WHERE VendorID = '" & Replace(txtEmpID.Text.Trim(), "'", "''") & "';"
                ' Any non-empty scalar result means at least one bill row exists. These checks use
                ' the trimmed text box value, while the Employee update below uses
                ' Session("txtEmpID"); the two match only after the form's ID has been stored in
                ' Session.
                If gf_ExecuteQueryScalar(lsSQL, CType(Session("cnGlobal"), OleDbConnection)) <> "" Then
                    ' JavaScriptStringEncode escapes the ID so a quote in it cannot end the
                    ' alert's string literal.
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> alert('" & HttpUtility.JavaScriptStringEncode(txtEmpID.Text.Trim()) & " cannot be converted to Employee because " & HttpUtility.JavaScriptStringEncode(txtEmpID.Text.Trim()) & " has some vendor bills associated.'); </script>")
                    Exit Sub
                End If
                lsSQL = "SELECT VendorID FROM PurchaseOrder  WHERE VendorID = '" & Replace(txtEmpID.Text.Trim(), "'", "''") & "';"
                If gf_ExecuteQueryScalar(lsSQL, CType(Session("cnGlobal"), OleDbConnection)) <> "" Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> alert('" & HttpUtility.JavaScriptStringEncode(txtEmpID.Text.Trim()) & " cannot be converted to Employee because " & HttpUtility.JavaScriptStringEncode(txtEmpID.Text.Trim()) & " has some purchase orders associated.'); </script>")
                    Exit Sub
                End If

                'Converting vendor into employee
                lsSQL = "Update Employee set IsSub = 0,EmpFName='" & Replace(txtEmpFName.Text, "'", "''") & "',EmpLName='" & Replace(txtEmpLName.Text, "'", "''") & "',DefaultGroupID='ALL' "
                ' The row to convert is picked by the ID held in Session, not by the text box.
                lsSQL += " WHERE EmployeeID = '" & Replace(CStr(Session("txtEmpID")), "'", "''") & "';"
                lsCmd = New OleDbCommand(lsSQL, CType(Session("cnGlobal"), OleDbConnection))
                ' ExecuteNonQuery needs the shared connection to be open already; a closed
                ' connection throws, and the outer Catch reports it.
                lsCmd.ExecuteNonQuery()

                ' Errors are swallowed here, so a failed relabel does not stop the conversion.
                ' Only rows for this ID with EntryType 5 change, to 6; rows with other types keep
                ' their value.
                Try
                    lsSQL = "UPDATE LinkedFiles SET EntryType=" & 6
                    lsSQL += " WHERE LinkedRecordID = '" & Replace(CStr(Session("txtEmpID")), "'", "''") & "' "
                    lsSQL += "AND EntryType = " & 5 & ";"
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lsSQL)
                Catch ex As Exception
                End Try

                ' Uses the trimmed text box ID, unlike the linked-file update, and changes
                ' EntryType from 1 to 0; errors are ignored the same way.
                Try
                    lsSQL = "UPDATE ToDoTable SET EntryType=" & 0
                    lsSQL += " WHERE LinkedRecordID = '" & Replace(txtEmpID.Text.Trim(), "'", "''") & "' "
                    lsSQL += "AND EntryType = " & 1 & ";"
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lsSQL)
                Catch ex As Exception
                End Try

                lsSQL = String.Empty
                ' Removes every existing group detail row for the ID before gp_UpdateGroupTables
                ' is called with the "Employee" type.
                lsSQL = "DELETE FROM EmployeeGroupDetail WHERE EmployeeID = '" & Replace(CStr(Session("txtEmpID")), "'", "''") & "';"
                lsCmd = New OleDbCommand(lsSQL, CType(Session("cnGlobal"), OleDbConnection))
                lsCmd.ExecuteNonQuery()

                gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), Session("txtEmpID").ToString, "Employee", Session("gs_DataProvider"), "")
                ' The success alert is registered only after the group rows are rebuilt.
                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> alert('Vendor Converted to Employee Sucessfully.'); </script>")
            End If
        Catch ex As Exception
            ' Reached for any exception from the checks' queries or the unguarded writes.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> alert('Vendor could not be converted to Employee.'); </script>")
        End Try
    End Sub

#Region " Save Record "
    'Sub to save the record
    Protected Sub lnkSave_Click1(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ' Passes Nothing for both arguments, so cmdSave_Click has to work without sender or event
        ' data.
        cmdSave_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Builds one display column per employee by joining fields with " |. ". The SQL provider uses
    ''' + with coalesce, so for E1, Smith, John and a null middle initial and title it gives "E1 |.
    ''' Smith |. John |.  |. ". The other branch joins with &amp; and double-quoted literals. Any
    ''' exception is swallowed, which leaves Session("VenManagerData") as it was.
    ''' </summary>
    Private Sub fp_FillList()
        Dim ldsDataSet As DataTable
        Dim lstrSelect As String
        Dim lstrFilters As String
        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lstrSelect = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID"
            Else
                lstrSelect = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID"
            End If
            ' Keeps only rows whose Status is null or 'Active'.
            lstrSelect += " FROM Employee WHERE ( (Status IS NULL OR Status='Active')) "
            lstrFilters = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
            ' Drops one trailing comma, so "'A','B'," becomes "'A','B'". The setting is put into
            ' IN(...) unchanged, so it must already be a list of quoted values.
            If lstrFilters.EndsWith(",") Then
                lstrFilters = lstrFilters.Substring(0, lstrFilters.Length - 1)
            End If
            ' The filter applies only when the checkbox is ticked and the setting is not empty.
            If chkFilters.Checked AndAlso lstrFilters <> "" Then
                lstrSelect += "AND EmployeeID IN(" & lstrFilters & ") "
            End If
            lstrSelect += " ORDER BY EmployeeID;"
            ldsDataSet = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lstrSelect, 1, 10, CInt(Session("MaximumRecords")), True)

            Session("VenManagerData") = ldsDataSet
        Catch ex As Exception
        Finally
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Starts every employee permission flag at True and clears one only when security is on and
    ''' its digit in the settings string is 0. Missing or unreadable positions therefore keep the
    ''' permission.
    ''' </summary>
    Private Sub fp_GetEmployeeSecurity(ByVal UID As String)

        Dim liCount As Short
        Dim lscurrentchar As Short
        ' Upper bound 13, so the array holds 14 slots, indices 0 to 13.
        Dim lbytUserrights(13) As Byte

        Session("AllowToUse_Emp") = True
        Session("AllowUpdate_Emp") = True
        Session("AllowDelete_Emp") = True
        Session("AllowAddNew_Emp") = True
        Session("AllowReadUpdateDeleteAll_Emp") = True
        Session("AllowGroupToUse_Emp") = True
        Session("AllowGroupUpdate_Emp") = True
        Session("AllowGroupDelete_Emp") = True
        Session("AllowReminders_Emp") = True
        Session("AllowReadRate_Emp") = True
        Session("AllowReadUpdate_Emp_whomIManage") = True

        Dim ls_security As String
        ' load user rights

        lscurrentchar = 0
        For liCount = 0 To 13

            ' The string "1" converts to byte 1, the default for every slot.
            lbytUserrights(liCount) = "1"
        Next
        If Session("gb_SecurityOn") = True Then
            ls_security = gf_GetSecuritySettings(9, UID, CType(Session("cnGlobal"), OleDbConnection), True, False)
            ' Replace works on non-overlapping matches, so runs of bars need several passes. For
            ' example "|0|||" becomes "|0|1||" after the first pass and "|0|1|1|" after the
            ' second.
            ls_security = ls_security.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            If Left(ls_security, 1) = "|" Then
                ' Drops the first and last characters, assuming the string also ends with a bar:
                ' "|0|1|1|" becomes "0|1|1".
                ls_security = Mid(ls_security, 2, ls_security.Length - 2)
            End If
            ' Stepping by two reads the characters at even positions, so "0|1|1" fills slots 0, 1
            ' and 2 with 0, 1 and 1. This only lines up when every value is one character.
            For liCount = 0 To Len(Trim(ls_security)) - 1 Step 2
                Try
                    ' Resets the slot first, so a failed Substring leaves 1. Past index 13 both
                    ' assignments throw and are ignored.
                    lbytUserrights(lscurrentchar) = "1"
                Catch
                End Try
                Try
                    lbytUserrights(lscurrentchar) = ls_security.Substring(liCount, 1)
                Catch
                End Try

                lscurrentchar = lscurrentchar + 1
            Next

            ' Only an exact 0 revokes a right; this method never reads slots 8, 9 and 13.
            If lbytUserrights(0) = CByte(0) Then

                Session("AllowToUse_Emp") = False
            End If


            If lbytUserrights(1) = CByte(0) Then

                Session("AllowUpdate_Emp") = False
            End If

            If lbytUserrights(2) = CByte(0) Then

                Session("AllowDelete_Emp") = False
            End If


            If lbytUserrights(3) = CByte(0) Then

                Session("AllowAddNew_Emp") = False
            End If
            If lbytUserrights(4) = CByte(0) Then

                Session("AllowReadUpdateDeleteAll_Emp") = False
            End If
            '**********Group security***********

            If lbytUserrights(5) = CByte(0) Then

                Session("AllowGroupToUse_Emp") = False
            End If

            If lbytUserrights(6) = CByte(0) Then

                Session("AllowGroupUpdate_Emp") = False
            End If

            If lbytUserrights(7) = CByte(0) Then

                Session("AllowGroupDelete_Emp") = False
            End If

            '10th bit = Reminders
            If lbytUserrights(10) = CByte(0) Then

                Session("AllowReminders_Emp") = False
            End If
            If lbytUserrights(11) = CByte(0) Then

                Session("AllowReadRate_Emp") = False
            End If
            If lbytUserrights(12) = CByte(0) Then

                Session("AllowReadUpdate_Emp_whomIManage") = False
            End If

        End If

        ' Runs even when security is off. It stores "True" only when both settings are granted.
        If gf_GetSingleSecuritySetting(11, 0, 7) And gf_GetSingleSecuritySetting(11, 1, 7) Then

            ViewState("SFSUpdateSecurity") = "True"
        Else

            ViewState("SFSUpdateSecurity") = "False"

        End If
    End Sub
#Region " Header Controls & View State "

    ''' <summary>
    ''' The two arrays are parallel, so othertype must be at least as long as txtOther. Empty boxes
    ''' and unlisted types are skipped. At the first invalid value the box is cleared, an alert is
    ''' shown and False is returned; currency boxes before it stay reformatted.
    ''' </summary>
    Private Function fp_ValidateProjectOther(ByVal txtOther() As TextBox, ByVal othertype() As String) As Boolean
        Dim liInd As Short
        Try
            For liInd = 0 To txtOther.Length - 1
                If txtOther(liInd).Text <> "" Then
                    Select Case (othertype(liInd).ToUpper)
                        Case "NUMERIC"
                            If Not IsNumeric(txtOther(liInd).Text.Trim()) Then
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> alert('Please enter a valid Numeric Value.'); </script>")
                                txtOther(liInd).Text = ""
                                Return False
                            End If
                        Case "DATE"
                            If Not IsDate(txtOther(liInd).Text.Trim()) Then
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> alert('Please enter a valid Date.'); </script>")
                                txtOther(liInd).Text = ""
                                Return False
                            End If
                        Case "CURRENCY"
                            Try
                                ' Parses with the current culture's currency style, so input like
                                ' a symbol with group separators is accepted. The number is then
                                ' written back and formatted as currency on the next line.
                                txtOther(liInd).Text = Convert.ToString(Double.Parse(txtOther(liInd).Text.Trim, System.Globalization.NumberStyles.Currency))
                                txtOther(liInd).Text = Format(txtOther(liInd).Text.Trim, "Currency")
                            Catch ex As Exception
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> alert('Please enter a valid Currency Value. '); </script>")
                                txtOther(liInd).Text = ""
                                Return False
                            End Try
                    End Select
                End If

            Next
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

    Protected Sub lnkAttachFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
        Dim lstrScript As String
        Dim lstrFileAttachID As String
        lstrFileAttachID = txtEmpID.Text
        ' The ID is URL-encoded for the query string, then JavaScript-encoded for the string
        ' literal it sits in.
        lstrScript = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & HttpUtility.JavaScriptStringEncode(Server.UrlEncode(lstrFileAttachID))
        lstrScript &= "&Type=" & 5 & "'"
        ' No window is opened when the ID is empty.
        If lstrFileAttachID <> "" Then
            ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "MyWin", lstrScript & ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
        End If

    End Sub

    Protected Sub LnkEmpProjFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkEmpProjFilters.Click

        ' ReturnURL is cleared before the filter window opens for "Employee" with "txtMangr".
        Session("ReturnURL") = ""

        gp_OpenFilterWindow("Employee", Page, "txtMangr")


    End Sub


    Protected Sub cmdLinkFile_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdLinkFile.Click
        lnkAttachFiles_Click(Nothing, Nothing)
    End Sub


    Protected Sub lnkPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrevious.Click
        lnkNext.Enabled = True
        cmdNext.Enabled = True
        ' The index moves before the bounds check. For example 1 becomes 0, VenID0 is loaded and
        ' Previous is disabled. If it goes below 0, it is put back to 0.
        ViewState("rowIndex") = ViewState("rowIndex") - 1
        Try
            ' If the Session entry is missing, ToString throws and the empty Catch swallows it.
            ' rowIndex has already changed by then, but RowIndexForSelection has not.
            If Session("hashtableVenID").ToString <> "" Then
                If ViewState("rowIndex") >= 0 Then
                    fp_ProcessSessionVariables(True, True, CType(Session("hashtableVenID"), Hashtable)("VenID" & ViewState("rowIndex")))
                    If ViewState("rowIndex") = 0 Then
                        lnkPrevious.Enabled = False
                        cmdPrevious.Enabled = False
                    End If
                Else
                    lnkPrevious.Enabled = False
                    cmdPrevious.Enabled = False
                    ViewState("rowIndex") = 0
                End If
            End If
            ' Decremented on every pass that reaches it, including when the index was put back to
            ' 0.
            ViewState("RowIndexForSelection") = CInt(ViewState("RowIndexForSelection")) - 1
        Catch ex As Exception

        End Try
    End Sub


    Protected Sub lnkNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNext.Click
        lnkPrevious.Enabled = True
        cmdPrevious.Enabled = True
        ' With 3 entries, index 1 becomes 2, VenID2 is loaded, and because 2 is at least 3 minus
        ' 1, Next is disabled. Past the end, the increment is undone.
        ViewState("rowIndex") = ViewState("rowIndex") + 1
        Try
            If Session("hashtableVenID").ToString <> "" Then
                If ViewState("rowIndex") < CType(Session("hashtableVenID"), Hashtable).Count Then
                    fp_ProcessSessionVariables(True, True, CType(Session("hashtableVenID"), Hashtable)("VenID" & ViewState("rowIndex")))
                    If ViewState("rowIndex") >= (CType(Session("hashtableVenID"), Hashtable).Count() - 1) Then
                        lnkNext.Enabled = False
                        cmdNext.Enabled = False
                    End If
                Else
                    lnkNext.Enabled = False
                    cmdNext.Enabled = False
                    ViewState("rowIndex") = ViewState("rowIndex") - 1
                End If
            End If
            ViewState("RowIndexForSelection") = CInt(ViewState("RowIndexForSelection")) + 1
        Catch ex As Exception

        End Try
    End Sub

    Protected Sub cmdPrevious_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrevious.Click
        lnkPrevious_Click(Nothing, Nothing)
    End Sub

    Protected Sub cmdNext_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNext.Click
        lnkNext_Click(Nothing, Nothing)

    End Sub


    Protected Sub cmbDateShortCuts_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDateShortCuts.SelectedIndexChanged
        ' With On Error Resume Next, any failing statement is skipped and the ones after it still
        ' run.
        On Error Resume Next
        ' "CUSTOM" leaves the date boxes as the user typed them.
        If cmbDateShortCuts.Text.ToUpper = "CUSTOM" Then
            Exit Sub
        End If
        ' Turns the chosen shortcut text into the start and end dates written below.
        gp_selStaticDate(cmbDateShortCuts.SelectedItem.Text, fs_StartDate, fs_EndDate)
        ' The flag is True only while the date boxes are written, and is set back to False
        ' straight after.
        fSkipDDChange = True
        txtStartDate.Text = fs_StartDate
        txtEndDate.Text = fs_EndDate
        fSkipDDChange = False
        PanelToShow.Text = gc_StaticDate 'custom

    End Sub


    Protected Sub btnRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnRefresh.Click
        ' The image button and the link both run the same refresh.
        fp_RefreshVendorTotals()
    End Sub


    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_RefreshVendorTotals()
    End Sub

    Protected Sub cmdViewTasks_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdViewTasks.Click
        fp_RedirecttoToDo()
    End Sub
    Protected Sub lnkViewTasks_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkViewTasks.Click
        fp_RedirecttoToDo()
    End Sub

    Private Sub fp_RedirecttoToDo()
        If gf_GetSingleSecuritySetting(55, 0, 5) Then
            ' Passes the Session ID as VendorID and the text box ID as the linked record, both
            ' URL-encoded. Response.Redirect ends the response, so nothing after it runs.
            Response.Redirect("../ToDo/Tasks.aspx?VendorID=" & Server.UrlEncode(Session("txtEmpID")) & "&pParticularLinkedRecordID=" & Server.UrlEncode(txtEmpID.Text) & "&EntryType=" & 1)
        Else
            Alert.Show("You need a higher level of permissions to access this feature.", "alert")
        End If
    End Sub

    Protected Sub lnkTasks_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkTasks.Click
        cmdTasks_Click(Nothing, Nothing)

    End Sub

    Protected Sub cmdTasks_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdTasks.Click
        ' Only checks permission and shows the alert; when permission is granted, the method does
        ' nothing more.
        If gf_GetSingleSecuritySetting(55, 1, 5) = False Then

            Alert.Show("You need a higher level of permissions to access this feature.", "alert")
            Exit Sub
        End If

    End Sub

    Private Sub fp_FillCurrencyDD()
        Dim lsSQL As String = ""
        Dim ldsTemp As DataTable
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ' Builds each label as country plus symbol in brackets, using + for SQL and & with
            ' double-quoted literals for other providers.
            lsSQL = "SELECT CurrencyID,Country + ' [ ' + CurrencySymbol  + ' ] ' AS Name from CurrencyMultiplier ORDER BY Country;"
        Else
            lsSQL = "SELECT CurrencyID,Country & "" [ ""  & CurrencySymbol & "" ] ""  AS Name from CurrencyMultiplier ORDER BY Country;"

        End If

        ldsTemp = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), lsSQL)
        ddVendorCurrency.DataTextField = "Name"
        ddVendorCurrency.DataValueField = "CurrencyID"
        ddVendorCurrency.DataSource = ldsTemp
        ddVendorCurrency.DataBind()
        ' Adds a blank first item whose value is Guid.Empty, after DataBind so binding does not
        ' remove it.
        ddVendorCurrency.Items.Insert(0, New ListItem("", Guid.Empty.ToString()))

        If Not ddVendorCurrency Is Nothing Then
            For Each iListItm As ListItem In ddVendorCurrency.Items
                ' Gives every item, the blank one included, a Title attribute equal to its text.
                iListItm.Attributes.Add("Title", iListItm.Text)
            Next
        End If

    End Sub
End Class
