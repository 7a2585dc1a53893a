' Fills the vendor edit form, either clearing it to new-record defaults or loading one Employee
' row by its EmployeeID, and handles leaving the page. fp_ProcessSessionVariables resets controls
' first when asked. It then reads the row through the OLE DB connection kept in
' Session("CnGlobal"), and runs a second query against WebUsers to set the web-user box. Session
' keys EmpMode, txtEmpID, VendorID and ddEmpSecurity follow the form: EmpMode holds "New" after a
' reset and "Edit" once a row is read. Both close handlers redirect back to Vendor.aspx, carrying
' the paging state held in ViewState.
#Region "IMPORTS"
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
#End Region

Partial Class Vendor_VendorEdit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The reset runs before the load, so calling with both flags true clears the form and then
    ''' overwrites it from the record. Any column skipped below for being DBNull keeps its reset
    ''' default. With pDoFlood true but pID empty, only Session("txtEmpID") is set, to the empty
    ''' string, and nothing is read.
    ''' </summary>
    Private Sub fp_ProcessSessionVariables(ByVal pDoReset As Boolean, Optional ByVal pDoFlood As Boolean = False, Optional ByVal pID As String = "")
        If pDoReset = True Then
            Session("EmpMode") = "New"
            txtEmpID.Text = ""
            txtEmpSS.Text = ""
            txtEmpFName.Text = ""
            txtEmpMI.Text = ""
            txtEmpLName.Text = ""
            txtCompany.Text = ""
            txtEmpTitle.Text = ""
            txtEmpStreet.Text = ""
            txtEmpstreet2.Text = ""
            txtEmpCity.Text = ""
            txtEmpState.Text = ""
            txtEmpZip.Text = ""
            txtEmpCountry.Text = ""
            txtEmpPhone.Text = ""
            txtMobNo.Text = ""
            txtEmpExt.Text = ""
            txtEmpFax.Text = ""
            txtEmpEmail.Text = ""
            txtEmpOther1.Text = ""
            txtEmpOther2.Text = ""
            txtEmpPerDay.Text = ""
            txtEmpPerWeek.Text = ""
            chkEmpAutoOvertime.Checked = False
            ddEmpStatus.SelectedValue = "Active"
            ddVendorCurrency.SelectedIndex = 0
            ddEmpSecurity.SelectedValue = "Default"
            txtEmpMemo.Text = ""
            Session("ddEmpSecurity") = ""
            ddEmpRole.SelectedIndex = 0
            ddSubmitTo.SelectedValue = "Anyone"
            chkEmpBQUser.Checked = False
            chkWebUser.Checked = False
            txtEmpBR.Text = ""
            txtEmpBROT.Text = ""
            txtEmpCR.Text = ""
            txtEmpCROT.Text = ""
            ' Assigning the Integer 1 stores the text "1", the multiplier a new vendor starts
            ' with.
            txtOverHeadMult.Text = 1
            ' The hire date defaults to today. SelectedValue is set from numbers, e.g. month 3,
            ' day 7 gives "3" and "7", so the lists must hold unpadded values or the assignment
            ' throws.
            ddHireMonth.SelectedValue = Today.Month
            ddHireDay.SelectedValue = Today.Day
            ddHireYear.SelectedValue = Today.Year
            ' The placeholder items MM, DD and YYYY stand for no date. The load code below falls
            ' back to the same three when a date column is DBNull.
            ddReleaseMonth.SelectedValue = "MM"
            ddReleaseDay.SelectedValue = "DD"
            ddReleaseYear.SelectedValue = "YYYY"
            ' The two auto-approve boxes start from stored settings looked up by key, with "0"
            ' passed as the fallback, rather than from a fixed value.
            chkAutoApproveTE.Checked = gf_GetSettings(Session("cnGlobal"), "FRMEMP_AUTO_APPROVE_TE_EMP", "0", False, "")
            chkAutoApproveEL.Checked = gf_GetSettings(Session("cnGlobal"), "FRMEMP_AUTO_APPROVE_EL_EMP", "0", False, "")

            txtEmpDetFName.Text = ""
            txtEmpRelation.Text = ""
            txtEmpPh.Text = ""
            txtMangr.Text = ""
            chkEmpDate.Checked = False
            ddRemindMonth.SelectedValue = "MM"
            ddRemindDay.SelectedValue = "DD"
            ddRemindYear.SelectedValue = "YYYY"
            ddNxtRemindMonth.SelectedValue = "MM"
            ddNxtRemindDay.SelectedValue = "DD"
            ddNxtRemindYear.SelectedValue = "YYYY"
            chkEmpRemind.Checked = False
            txtEmpRemindMess.Text = ""
            txtEmpOther3.Text = ""
            txtEmpOther4.Text = ""
            txtEmpOther5.Text = ""

            ' A loaded record only replaces the reset group text "All Vendors" when its
            ' DefaultGroupID is not null, and only replaces the login when LoginID is not null.
            txtLogin.Text = ""
            'Default Vendor Group -S
            txtVendorDefaultGroup.Text = "All Vendors"
            'Default Vendor Group -E
            Session("ddEmpSecurity") = ""
        End If
        If pDoFlood = True Then
            Dim strSQLString As String
            Dim myCommand As OleDbCommand
            Dim objDataReader As OleDbDataReader
            Dim strNotes As String
            Dim dDate As Date
            Dim rDate As Date
            Dim nDate As Date
            Dim gDate As Date
            ' This is stored before the emptiness check, so a load with an empty ID still clears
            ' the saved ID.
            Session("txtEmpID") = pID
            If pID <> "" Then

                ' OLE DB binds positional ? markers by order. The parameter names given to
                ' AddWithValue are ignored, and only the order of the calls decides which value
                ' fills which marker.
                strSQLString = "SELECT * FROM Employee WHERE EmployeeID = ?;"

                ' The connection in session must already be open. This method neither opens nor
                ' closes it; it only closes the reader it creates.
                myCommand = New OleDbCommand(strSQLString, HttpContext.Current.Session("CnGlobal"))
                myCommand.Parameters.AddWithValue("@EmployeeID", pID)
                Try
                    objDataReader = myCommand.ExecuteReader()
                    ' If no row matches, nothing in the loop runs: EmpMode keeps its prior value,
                    ' the ID box stays enabled and the controls keep whatever they held. If
                    ' several rows match, the last one read wins.
                    While (objDataReader.Read())
                        System.Web.HttpContext.Current.Session("EmpMode") = "Edit"
                        ' Concatenating with "" turns a DBNull column into an empty string, which
                        ' is why most text fields need no IsDBNull test.
                        txtEmpID.Text = objDataReader.Item("EmployeeID") & ""
                        ' Both session keys hold the trimmed ID, e.g. "V100  " becomes "V100".
                        System.Web.HttpContext.Current.Session("txtEmpID") = txtEmpID.Text.Trim()
                        System.Web.HttpContext.Current.Session("VendorID") = txtEmpID.Text.Trim()
                        ' The key box is locked once a record is loaded, so an edit cannot change
                        ' which row it belongs to.
                        txtEmpID.Enabled = False
                        txtEmpSS.Text = objDataReader.Item("EmpSSN") & ""
                        ' The helper is only given nonempty salutations. Setting Text afterwards
                        ' selects the list item whose value matches the stored one.
                        If objDataReader.Item("EmpSalt") & "" <> "" Then
                            gf_HandleMissingComboItem(ddEmpName, objDataReader.Item("EmpSalt"))
                        End If
                        ddEmpName.Text = objDataReader.Item("EmpSalt") & ""
                        txtMangr.Text = objDataReader.Item("EmpManager") & ""
                        txtEmpFName.Text = objDataReader.Item("EmpFName") & ""
                        txtEmpMI.Text = objDataReader.Item("EmpMI") & ""
                        txtEmpLName.Text = objDataReader.Item("EmpLName") & ""
                        txtCompany.Text = objDataReader.Item("EmpCompany") & ""
                        txtEmpTitle.Text = objDataReader.Item("EmpTitle") & ""
                        txtEmpStreet.Text = objDataReader.Item("EmpStreet") & ""
                        txtEmpstreet2.Text = objDataReader.Item("EmpStreet2") & ""
                        txtEmpCity.Text = objDataReader.Item("EmpCity") & ""
                        txtEmpState.Text = objDataReader.Item("EmpState") & ""
                        ' Zip, phone, mobile and fax go through gf_FormatPhoneNumber2 with three
                        ' inputs: the raw text, a per-field session value and a kind string. They
                        ' are not copied straight in.
                        txtEmpZip.Text = gf_FormatPhoneNumber2(objDataReader.Item("EmpZip") & "", Session("Ven_Zip"), "Zip")
                        txtEmpCountry.Text = objDataReader.Item("EmpCountry") & ""
                        txtEmpPhone.Text = gf_FormatPhoneNumber2(objDataReader.Item("EmpHPhone") & "", Session("VenPhone"), "Phone")
                        txtMobNo.Text = gf_FormatPhoneNumber2(objDataReader.Item("MobileNumber") & "", Session("VenMobile"), "Phone")
                        txtEmpExt.Text = objDataReader.Item("EmpExtension") & ""
                        txtEmpFax.Text = gf_FormatPhoneNumber2(objDataReader.Item("EmpHFax") & "", Session("VenFax"), "Phone")
                        txtEmpEmail.Text = objDataReader.Item("EmpEmail") & ""
                        txtEmpOther1.Text = objDataReader.Item("EmpOther1") & ""
                        txtEmpOther2.Text = objDataReader.Item("EmpOther2") & ""
                        ddEmpStatus.SelectedValue = objDataReader.Item("Status") & ""
                        strNotes = objDataReader.Item("EmpMemo") & ""
                        ' An empty memo skips CRTF2Text, so the memo box keeps its previous text
                        ' rather than being cleared here.
                        If strNotes.Length > 0 Then
                            txtEmpMemo.Text = CRTF2Text(strNotes)
                        End If
                        txtMangr.Text = objDataReader.Item("EmpManager") & ""

                        If objDataReader.Item("EmpNSS") & "" <> "" Then
                            gf_HandleMissingComboItem(ddEmpSecurity, objDataReader.Item("EmpNSS"))
                        End If
                        ' Setting Text selects by value. The session copy of the selected security
                        ' level outlives this request.
                        ddEmpSecurity.Text = objDataReader.Item("EmpNSS") & ""
                        Session("ddEmpSecurity") = ddEmpSecurity.Text
                        ' EmpRole and SubmitTo are used as list positions, not values: a stored 2
                        ' selects the third item, so reordering these lists changes what loads.
                        If Not IsDBNull(objDataReader.Item("EmpRole")) Then ddEmpRole.SelectedIndex = objDataReader.Item("EmpRole") & ""
                        If Not IsDBNull(objDataReader.Item("SubmitTo")) Then ddSubmitTo.SelectedIndex = objDataReader.Item("SubmitTo") & ""
                        ' CBool turns any nonzero number into True, and the String round trip
                        ' converts back to Boolean for Checked, e.g. -1 gives "True" and then a
                        ' ticked box.
                        If Not IsDBNull(objDataReader.Item("BQUser")) Then chkEmpBQUser.Checked = CStr(CBool(objDataReader.Item("BQUser"))) & ""
                        ' Rates are formatted with gs_DecimalPlacesForRates digits in the current
                        ' culture, e.g. 45.5 with two places becomes "$45.50" under en-US. A null
                        ' rate leaves the text as it was.
                        If Not IsDBNull(objDataReader.Item("EmpBillRate")) Then txtEmpBR.Text = FormatCurrency(objDataReader.Item("EmpBillRate"), gs_DecimalPlacesForRates, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault) & ""
                        If Not IsDBNull(objDataReader.Item("EmpOTBillRate")) Then txtEmpBROT.Text = FormatCurrency(objDataReader.Item("EmpOTBillRate"), gs_DecimalPlacesForRates, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault) & ""
                        If Not IsDBNull(objDataReader.Item("EmpCostRate")) Then txtEmpCR.Text = FormatCurrency(objDataReader.Item("EmpCostRate"), gs_DecimalPlacesForRates, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault) & ""
                        If Not IsDBNull(objDataReader.Item("EmpOTCostRate")) Then txtEmpCROT.Text = FormatCurrency(objDataReader.Item("EmpOTCostRate"), gs_DecimalPlacesForRates, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault) & ""
                        ' OverheadFactor is copied as is, so a null gives an empty box rather than
                        ' the reset default of 1.
                        txtOverHeadMult.Text = objDataReader.Item("OverheadFactor") & ""
                        If Not IsDBNull(objDataReader.Item("CurrencyID")) Then
                            ' CurrencyID is matched against the item values as text. A null keeps
                            ' the current selection.
                            ddVendorCurrency.SelectedValue = objDataReader.Item("CurrencyID").ToString
                        End If

                        ' OrElse stops before the comparison when the column is DBNull, so only a
                        ' non-null, nonzero value ticks the box.
                        If (objDataReader.Item("AutoApproveTime") Is DBNull.Value OrElse objDataReader.Item("AutoApproveTime") = 0) Then
                            chkAutoApproveTE.Checked = False
                        Else
                            chkAutoApproveTE.Checked = True
                        End If
                        If (objDataReader.Item("AutoApproveExpense") Is DBNull.Value OrElse objDataReader.Item("AutoApproveExpense") = 0) Then
                            chkAutoApproveEL.Checked = False
                        Else
                            chkAutoApproveEL.Checked = True
                        End If

                        txtEmpPerDay.Text = objDataReader.Item("StandardDayHours") & ""
                        txtEmpPerWeek.Text = objDataReader.Item("StandardHours") & ""
                        If Not IsDBNull(objDataReader.Item("AutoOTCheck")) Then chkEmpAutoOvertime.Checked = CStr(CBool(objDataReader.Item("AutoOTCheck"))) & ""
                        ' Each date fills its three lists from the parts of the stored date, e.g.
                        ' month 1, day 2 gives "1" and "2". A null date falls back to the
                        ' MM/DD/YYYY placeholders.
                        If Not IsDBNull(objDataReader.Item("EmpDateHired")) Then
                            dDate = CDate(objDataReader.Item("EmpDateHired"))
                            ddHireMonth.SelectedValue = dDate.Month
                            ddHireDay.SelectedValue = dDate.Day
                            ddHireYear.SelectedValue = dDate.Year
                        Else
                            ddHireMonth.SelectedValue = "MM"
                            ddHireDay.SelectedValue = "DD"
                            ddHireYear.SelectedValue = "YYYY"
                        End If
                        If Not IsDBNull(objDataReader.Item("EmpDateReleased")) Then
                            rDate = CDate(objDataReader.Item("EmpDateReleased"))
                            ddReleaseMonth.SelectedValue = rDate.Month
                            ddReleaseDay.SelectedValue = rDate.Day
                            ddReleaseYear.SelectedValue = rDate.Year
                        Else
                            ddReleaseMonth.SelectedValue = "MM"
                            ddReleaseDay.SelectedValue = "DD"
                            ddReleaseYear.SelectedValue = "YYYY"
                        End If

                        'Reminder dates assingment
                        If Not IsDBNull(objDataReader.Item("EmpReminderDate")) Then
                            ' rDate is reused for the reminder date. The release date has already
                            ' been written to its lists, so the earlier value is no longer needed.
                            rDate = CDate(objDataReader.Item("EmpReminderDate"))
                            ddRemindMonth.SelectedValue = rDate.Month
                            ddRemindDay.SelectedValue = rDate.Day
                            ddRemindYear.SelectedValue = rDate.Year
                        Else
                            ddRemindMonth.SelectedValue = "MM"
                            ddRemindDay.SelectedValue = "DD"
                            ddRemindYear.SelectedValue = "YYYY"
                        End If

                        If Not IsDBNull(objDataReader.Item("EmpNextImpDate")) Then
                            gDate = CDate(objDataReader.Item("EmpNextImpDate"))
                            ddNxtRemindMonth.SelectedValue = gDate.Month
                            ddNxtRemindDay.SelectedValue = gDate.Day
                            ddNxtRemindYear.SelectedValue = gDate.Year
                        Else
                            ddNxtRemindMonth.SelectedValue = "MM"
                            ddNxtRemindDay.SelectedValue = "DD"
                            ddNxtRemindYear.SelectedValue = "YYYY"
                        End If
                        txtEmpDetFName.Text = objDataReader.Item("EmpContact") & ""
                        txtEmpRelation.Text = objDataReader.Item("EmpContactRelation") & ""
                        ' The contact phone uses the one-argument gf_FormatPhoneNumber, and only
                        ' when the column is not null; a null keeps the earlier text.
                        If Not IsDBNull(objDataReader.Item("EmpContactPhone")) Then
                            txtEmpPh.Text = gf_FormatPhoneNumber(objDataReader.Item("EmpContactPhone")) & ""
                        End If
                        ' The reminder flag uses the same nonzero-is-True conversion as BQUser.
                        If Not IsDBNull(objDataReader.Item("EmpReminderOnOff")) Then chkEmpDate.Checked = CStr(CBool(objDataReader.Item("EmpReminderOnOff"))) & ""
                        If Not IsDBNull(objDataReader.Item("EmpReminderDate")) Then
                            dDate = CDate(objDataReader.Item("EmpReminderDate"))
                            ddRemindMonth.SelectedValue = dDate.Month
                            ddRemindDay.SelectedValue = dDate.Day
                            ddRemindYear.SelectedValue = dDate.Year
                        End If
                        If Not IsDBNull(objDataReader.Item("EmpNextImpDate")) Then
                            nDate = CDate(objDataReader.Item("EmpNextImpDate"))
                            ddNxtRemindMonth.SelectedValue = nDate.Month
                            ddNxtRemindDay.SelectedValue = nDate.Day
                            ddNxtRemindYear.SelectedValue = nDate.Year
                        End If
                        If Not IsDBNull(objDataReader.Item("EmpLoadReminder")) Then chkEmpRemind.Checked = CStr(CBool(objDataReader.Item("EmpLoadReminder"))) & ""

                        If Not IsDBNull(objDataReader.Item("LoginID")) Then
                            txtLogin.Text = objDataReader.Item("LoginID") & ""
                        End If

                        'Default Vendor Group -S
                        If Not IsDBNull(objDataReader.Item("DefaultGroupID")) Then
                            txtVendorDefaultGroup.Text = objDataReader.Item("DefaultGroupID") & ""
                        End If
                        'Default Vendor Group -E

                        txtEmpRemindMess.Text = objDataReader.Item("EmpReminderMessage") & ""
                        txtEmpOther3.Text = objDataReader.Item("EmpOther3") & ""
                        txtEmpOther4.Text = objDataReader.Item("EmpOther4") & ""
                        txtEmpOther5.Text = objDataReader.Item("EmpOther5") & ""

                    End While
                    ' The reader is closed before the WebUsers query runs on the same connection.
                    ' Setting it to Nothing keeps the Finally block from closing it a second time.
                    objDataReader.Close()
                    objDataReader = Nothing

                    '===============================================================
                    '       WEB USER
                    '===============================================================

                    strSQLString = "SELECT EmployeeID FROM WebUsers " & _
                                    "WHERE  WebUsers.ProductID = ? " & _
                                    "AND EmployeeID=?;"

                    ' This is a second command on the same session connection, bound by position:
                    ' product code first, then ID.
                    myCommand = New OleDbCommand(strSQLString, HttpContext.Current.Session("CnGlobal"))
                    ' Session("ProdCode") & "" yields an empty string when the key is missing.
                    myCommand.Parameters.AddWithValue("@ProductID", Session("ProdCode") & "")
                    myCommand.Parameters.AddWithValue("@EmployeeID", pID)
                    ' ExecuteScalar gives Nothing only when no row comes back, so any matching
                    ' WebUsers row ticks the box.
                    If (myCommand.ExecuteScalar() Is Nothing) Then
                        chkWebUser.Checked = False
                    Else
                        chkWebUser.Checked = True
                    End If
                    myCommand.Dispose()
                    myCommand = Nothing
                Catch myerror As Exception
                    Throw
                Finally
                    ' This runs when an error leaves the first reader open; after a normal pass
                    ' the reader is already Nothing.
                    If objDataReader IsNot Nothing Then objDataReader.Close()
                    strSQLString = Nothing
                    strNotes = Nothing
                End Try
            End If
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' & binds looser than -, so the row index is worked out first: a stored 5 sends
        ' rowIndex=4, and a missing value (CInt of Nothing is 0) sends -1. Status carries the
        ' status list's shown text, not its value.
        Response.Redirect("Vendor.aspx?CurrentPageNo=" & ViewState("CurrentPageNo") & "&rowIndex=" & CInt(ViewState("RowIndexForSelection")) - 1 & "&Status=" & ddEmpStatus.SelectedItem.Text.Trim)
    End Sub

    ''' <summary>
    ''' This is the same redirect as the image button, for the text link.
    ''' </summary>
    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Response.Redirect("Vendor.aspx?CurrentPageNo=" & ViewState("CurrentPageNo") & "&rowIndex=" & CInt(ViewState("RowIndexForSelection")) - 1 & "&Status=" & ddEmpStatus.SelectedItem.Text.Trim)
    End Sub

    Private Sub fp_NavigateToHome()
        ' With On Error Resume Next, an error in any step below is skipped and the remaining steps
        ' still run, so the logout script is registered even if clearing state fails.
        On Error Resume Next
        dt = Nothing
        fp_KillSessionVariables()
        MaintainScrollPositionOnPostBack = False
        ' The block calls the client function LogoutNavigator when the page renders. The type and
        ' key pair keeps it from being registered twice in one response.
        Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

End Class
