' Partial page-class code for the vendor bill screen that works out the next bill number, switches
' between the bill editor and a list of previous bills, and opens pop-up windows for filters,
' attachments and the project journal. ff_getVBNum reads the stored numbering template from
' settings and normalises it through ff_AddCurlyBrackets so the counter sits inside braces. It
' then steps that counter until no VendorBill row has the resulting number. Tab state lives in the
' page: ViewState holds the bill GUID, a selection counter and the whole-bill delete flag, while
' the tab panels' BackImageUrl values also mark which tab is showing.
' fp_fillPreviouTabVendorBillgrid binds the previous-bills grid and must run before
' fp_BindSubmitImages, which reads each bound row's hidden approval status.
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

    Protected Sub FilterAct_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilterAct.Click
        ' Clears any stored return URL before the filter window opens.
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Activity", Page, "txtActivity")
    End Sub

    Protected Sub FilterExp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilterExp.Click
        Session("ReturnURL") = ""
        ' The expense filter writes its choice into the same txtActivity box as the activity
        ' filter.
        gp_OpenFilterWindow("Expense", Page, "txtActivity")
    End Sub

    Protected Sub lnkAttachFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
        Dim lswinopen As String

        ' Builds a window.open call to the attachment page, passing the bill GUID from ViewState
        ' and the type code 7.
        lswinopen = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & Me.ViewState("VendorBillGuidID_AsString").ToString
        lswinopen &= "&Type=" & Convert.ToString(7) & "'"
        ' The script is registered only when a bill GUID is present, so nothing opens for an
        ' unsaved bill.
        If Me.ViewState("VendorBillGuidID_AsString").ToString <> "" Then
            ' The key "MyWin" is also used by the project journal pop-up; the client script
            ' manager emits only the first block registered under a given type and key in a
            ' request.
            ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "MyWin", lswinopen & ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
        End If
    End Sub

    Protected Sub lnkDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        ' The link and the image button share one delete path through cmdDelete_Click.
        cmdDelete_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Works on a template such as "INV{0099}-A", where the braces mark the counter. The braced
    ''' template goes back through the ByRef parameter and ViewState("VBInvNumFull"), and the plain
    ''' number without braces is the return value. With ReducebyOne set, the counter steps down
    ''' instead of up.
    ''' </summary>
    Public Function ff_getVBNum(Optional ByRef ls_VBInvNumFull As String = "", Optional ByVal ReducebyOne As Boolean = False) As String
        'Funtion called when user add new row to generate invoidnumber
        'Get last LastVBInvNum from Settings Table
        Dim lsLastVBInvNum As String
        Dim liInteger As Integer
        Dim sTmp As String = ""
        Dim VBInvNumFull As String
        Dim liLengthOfInteger As Integer
        Dim NewIntegerAsString As String
        Dim NewIntegerAsLong As Long
        Dim rightOperand As String
        Dim LeftOperand As String
        'Get last LastVBInvNum from Settings Table
        lsLastVBInvNum = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "VB_LASTVBNUM", "{1000}", False, "")


        ' A template that already holds "}" past its first character is treated as bracketed;
        ' anything else is converted, e.g. "INV-0042A" becomes "INV-{42}A".
        If lsLastVBInvNum.IndexOf("}") > 0 Then

        Else
            lsLastVBInvNum = ff_AddCurlyBrackets(lsLastVBInvNum, False)
        End If

        ' Each pass starts from the template rebuilt in the pass before, so repeated collisions
        ' walk the counter on by one number per pass.
        tryagain:

        Dim nIntegerIndex As Integer = -1
        Dim endIntegerIndex As Integer = -1
        Dim NewcharCount As Integer = 0

        'Get the integer from the string in between the curly brackets
        nIntegerIndex = lsLastVBInvNum.IndexOf("{")
        If nIntegerIndex >= 0 Then
            endIntegerIndex = lsLastVBInvNum.IndexOf("}", nIntegerIndex)
            If endIntegerIndex > 0 And endIntegerIndex > nIntegerIndex Then

                LeftOperand = lsLastVBInvNum.Substring(0, nIntegerIndex)
                ' Takes the digits between the braces; LeftOperand and rightOperand keep the
                ' literal text on either side.
                NewIntegerAsString = lsLastVBInvNum.Substring(nIntegerIndex + 1, endIntegerIndex - nIntegerIndex - 1)
                rightOperand = lsLastVBInvNum.Substring(endIntegerIndex + 1)

                ' Remembers the original digit width so leading zeros can be restored after the
                ' arithmetic.
                NewcharCount = NewIntegerAsString.Length
                If ReducebyOne Then
                    NewIntegerAsLong = CInt(NewIntegerAsString) - 1
                Else
                    NewIntegerAsLong = CInt(NewIntegerAsString) + 1
                End If

                NewIntegerAsString = NewIntegerAsLong.ToString

                ' Zero-pads back to the old width, e.g. "0099" + 1 gives "100", which is padded to
                ' "0100"; a result that is already wider, such as "9999" + 1, is kept as "10000".
                If NewIntegerAsString.Length < (NewcharCount) Then
                    'pad the front with zeros
                    NewIntegerAsString = Space(NewcharCount - NewIntegerAsString.Length) + NewIntegerAsString
                    NewIntegerAsString = NewIntegerAsString.Replace(" ", "0")

                End If
                ' Keeps the braced form for the next pass and for the caller, while sTmp holds the
                ' visible number, e.g. "INV0100-A".
                lsLastVBInvNum = LeftOperand + "{" + NewIntegerAsString + "}" & rightOperand

                sTmp = LeftOperand + NewIntegerAsString + rightOperand
                VBInvNumFull = String.Empty
                'check valid number
                VBInvNumFull = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM VendorBill WHERE BillNumber='" & sTmp.ToString.Replace("'", "''") & "';", CType(Session("CnGlobal"), OleDbConnection))

                ' A non-zero count means the number is taken, so the loop tries the next counter
                ' value.
                If VBInvNumFull <> "" AndAlso VBInvNumFull <> "0" Then
                    'controlno by company already exist, do the auto increment for controlno
                    GoTo tryagain
                End If
            End If
        End If

        ' If the template has no matching brace pair, no candidate is built, the template is
        ' returned unchanged and the function returns an empty string.
        ls_VBInvNumFull = lsLastVBInvNum
        ViewState("VBInvNumFull") = lsLastVBInvNum
        ff_getVBNum = sTmp
    End Function

    ''' <summary>
    ''' Returns the input rewritten as a template with its first run of digits inside braces. Blank
    ''' input gives "{1000}". Leading zeros are lost because the digits go through Val, e.g. "0042"
    ''' becomes "42". Any exception is swallowed, and the function then returns Nothing.
    ''' </summary>
    Friend Function ff_AddCurlyBrackets(ByVal pLastInvNum As String, Optional ByVal lbUpdate As Boolean = True)
        'Change existing pLastInvNum so that any trailing number in pLastInvNum is
        'surrounded by curly brackets.
        'New numbers added to pLastInvNum will be incremented in the curly brackets
        Dim lrs As DataRow
        Dim LastReturnChar As Short
        Dim NonNumericChar As Short
        Dim ReturnChar As Short '-- location of the Next return char
        Dim i As Short
        Dim LeftOperand As String
        Dim rightOperand As String
        Dim WorkString As String
        Dim sTmp As String

        Try

            '-- Add {} to existing pLastInvNum in order to auto increment
            If Trim(pLastInvNum) = "" Then
                Return "{1000}"
            End If

            WorkString = Trim(pLastInvNum)

            ' Finds the 1-based position of the first digit anywhere in the text; 9999 means no
            ' digit was found.
            LastReturnChar = 9999
            For i = 0 To 9
                ReturnChar = CShort(InStr(1, WorkString, CStr(i), vbBinaryCompare))
                If ReturnChar < LastReturnChar And ReturnChar <> 0 Then
                    LastReturnChar = ReturnChar
                End If
            Next i

            ' Finds the first character in the ranges 33–47, 65–90 and 97–126, which cover letters
            ' and most punctuation; spaces and the characters 58–64 and 91–96 are not counted.
            NonNumericChar = 9999
            For i = 33 To 47
                ReturnChar = CShort(InStr(1, WorkString, Chr(i), vbBinaryCompare))
                If ReturnChar < NonNumericChar And ReturnChar <> 0 Then
                    NonNumericChar = ReturnChar
                End If
            Next i

            For i = 65 To 90
                ReturnChar = CShort(InStr(1, WorkString, Chr(i), vbBinaryCompare))
                If ReturnChar < NonNumericChar And ReturnChar <> 0 Then
                    NonNumericChar = ReturnChar
                End If
            Next i

            For i = 97 To 126
                ReturnChar = CShort(InStr(1, WorkString, Chr(i), vbBinaryCompare))
                If ReturnChar < NonNumericChar And ReturnChar <> 0 Then
                    NonNumericChar = ReturnChar
                End If
            Next i

            ' Without any such character, the whole value is read by Val, e.g. "00123" becomes
            ' "{123}".
            If NonNumericChar = 9999 Then 'no alpha chars found
                pLastInvNum = "{" & Val(pLastInvNum) & "}"
            Else

                ' The text starts with a digit, so the digits before the first counted character
                ' become the counter, e.g. "123ABC" becomes "{123}ABC".
                If LastReturnChar = 1 Then 'the first and last char is a numeric
                    rightOperand = Right(WorkString, (Len(Trim(pLastInvNum)) - NonNumericChar + 1))
                    LeftOperand = Left(WorkString, NonNumericChar - 1)
                    LeftOperand = CStr(Val(LeftOperand))
                    pLastInvNum = "{" & LeftOperand & "}" & rightOperand
                Else
                    ' With no digit at all, a "0" is appended and its position becomes the counter
                    ' start, so "ABC" becomes "ABC{0}".
                    If LastReturnChar = 9999 Then 'pLastInvNum consists of Non numeric chars only
                        'add a zero at the end and call it a day.
                        WorkString = WorkString & "0"
                        pLastInvNum = WorkString
                        LastReturnChar = CShort(Len(WorkString))
                    End If
                    'pLastInvNum has a string of integers at the end.
                    rightOperand = Left(WorkString, (LastReturnChar - 1))
                    LeftOperand = Right(WorkString, (Len(Trim(pLastInvNum)) - LastReturnChar + 1))
                    Dim liDigitCount As Integer = 0
                    ' Counts only the digits that run on from the first one, so any later text
                    ' stays outside the braces.
                    Do While liDigitCount < LeftOperand.Length AndAlso LeftOperand.Chars(liDigitCount) >= "0"c AndAlso LeftOperand.Chars(liDigitCount) <= "9"c
                        liDigitCount += 1
                    Loop
                    ' E.g. "INV-0042A" gives the prefix "INV-", the digits "0042" (read as 42) and
                    ' the tail "A", for "INV-{42}A".
                    pLastInvNum = rightOperand & "{" & CStr(Val(Left(LeftOperand, liDigitCount))) & "}" & Mid(LeftOperand, liDigitCount + 1)
                End If
            End If
            pLastInvNum = Trim(pLastInvNum)
            ff_AddCurlyBrackets = pLastInvNum
            sTmp = String.Empty
            Exit Function


        Catch ex As Exception

        Finally
            lrs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Switches between the list view and the edit view. The mode is matched without regard to case
    ''' or surrounding spaces, and any other value changes nothing.
    ''' </summary>
    Public Sub HideControls(Optional ByVal pMode As String = "Hide Grid")
        Select Case pMode.Trim.ToUpper
            Case "Hide Edit Panel".Trim.ToUpper
                PanelAdEditSFSdetail.Style.Add("display", "none")
                Panel2.Style.Add("display", "block")
                Panel2.Style.Add("top", "285px")
                gridVendorBills.Style.Add("display", "block")
                gridVendorBills.Style.Add("top", "250px")
                cmdSave.Enabled = False
                lnkSave.Enabled = False

                txtBillNo.Enabled = False
                lnkClose.Text = "Close"
                cmdClose.ImageUrl = "~/imagescss/icons_Small/cancel.png"
                lnkClose.ToolTip = "Close"
                cmdClose.ToolTip = "Close"
                LblDetails.Visible = False
                hrDetails.Style.Add("visibility", "hidden")

                ' In list view, Delete follows the session's delete permission.
                cmdDelete.Enabled = CBool(Session("giVB_AllowDelete"))
                lnkDelete.Enabled = CBool(Session("giVB_AllowDelete"))

                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Vendor_Bills_Overview.htm',false)")
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Vendor_Bills_Overview.htm',false)")

            Case "Hide Grid".Trim.ToUpper
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/vendor_bills_-_general_tab.htm',false)")
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/vendor_bills_-_general_tab.htm',false)")

                PanelAdEditSFSdetail.Style.Add("display", "block")
                gridVendorBills.Style.Add("top", "529px")
                gridVendorBills.Style.Add("display", "none")
                Panel2.Style.Add("display", "none")
                Panel2.Style.Add("top", "520px")

                lnkClose.Text = "Return"
                cmdClose.ImageUrl = "~/imagescss/icons_Small/arrow_undo.png"
                lnkClose.ToolTip = "Back"
                cmdClose.ToolTip = "Back"
                LblDetails.Visible = True
                hrDetails.Style.Add("visibility", "visible")
                ' Save is enabled unless the user may not edit approved bills and the bill's
                ' status is "2" (Approved); in that case Save keeps its current state.
                If Session("giVB_AllowEditApproved") = False And Session("ApprovalStatusVB") = "2" Then
                Else
                    cmdSave.Enabled = True
                    lnkSave.Enabled = True

                End If
                ' Delete is turned off while the editor is shown.
                cmdDelete.Enabled = False
                lnkDelete.Enabled = False

                txtBillNo.Enabled = True
        End Select
    End Sub

    ''' <summary>
    ''' Re-enables the containers that the confirmation alert disabled, then carries out the pending
    ''' delete.
    ''' </summary>
    Protected Sub cmdAlertOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAlertOk.Click
        PanelAlert.Visible = False
        pnlBottom.Enabled = True
        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        gridVendorBills.Enabled = True
        ' The ViewState flag chooses between deleting the whole bill, after which the
        ' previous-bills grid is rebuilt, and deleting the selected line through btnDel_Click.
        If Not IsNothing(ViewState("blnDeleteWholeVB")) AndAlso ViewState("blnDeleteWholeVB") = True Then
            fp_DeleteWholeVB()
            ViewState("blnDeleteWholeVB") = False
            fp_fillPreviouTabVendorBillgrid()
        Else
            btnDel_Click(Nothing, Nothing)
            gridVendorBills.SelectedIndex = -1
        End If

        Exit Sub
    End Sub

    Protected Sub cmdAlertCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAlertCancel.Click
        PanelAlert.Visible = False
        pnlBottom.Enabled = True
        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        gridVendorBills.Enabled = True
        ' Clears the flag so a later OK cannot delete the whole bill from a cancelled request.
        ViewState("blnDeleteWholeVB") = False
        Exit Sub
    End Sub

    Protected Sub chkChangeBillNo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkChangeBillNo.CheckedChanged

    End Sub


#Region "Project Journal"
    Protected Sub lnklistProjJournal_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnklistProjJournal.Click
        Try
            Dim lswinopen As String
            Dim gridbillID As String = CStr(Me.ViewState("VendorBillGuidID_AsString"))
            ' The project ID comes from cell 3 of the selected vendor bill row; with no row
            ' selected, the exception is caught and no window opens.
            lswinopen = "<script language=Javascript> var Nwnd=window.open('../Project/ProjectJournal.aspx?jProjectID=" & gridVendorBills.SelectedItem.Cells(3).Text
            ' The current bill GUID is passed as the link ID, with journal type 9.
            lswinopen &= "&jLinkID=" & gridbillID & "&JType=9'"
            If gridbillID <> "" Then
                ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "MyWin", lswinopen & ",'ProjectJournal','status=0,top=200,left=50,toolbar=0,width=940,height=540,scrollbars=0,resizable=0');Nwnd.focus()</script>")
            End If
        Catch ex As Exception
        End Try
        Exit Sub
    End Sub

    Protected Sub imgJournal_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgJournal.Click
        lnklistProjJournal_Click(Nothing, Nothing)
    End Sub
#End Region

    Private Sub fp_ClearPreviousItemDetails()

        ' Resets the line-entry fields, with Units back to "1".
        chkBillable.Checked = False
        chkXtra.Checked = False
        txtUnits.Text = "1"
        txtNewMemo.Text = ""

    End Sub

    ''' <summary>
    ''' Rebuilds the previous-bills grid on the given page; any error is swallowed and leaves the
    ''' grid as it was.
    ''' </summary>
    Public Sub fp_fillPreviouTabVendorBillgrid(Optional ByVal PageNumber As Integer = 0)
        'This procedure Is used To fill the previous tab vendor bill data grid. In other words; Vendor Grid display all Vendor Bills.
        Dim lsSql As String

        Try
            lsSql = "SELECT VendorBill.VendorBillID, VendorBill.BillNumber, VendorBill.BillDate, VendorBill.VendorID, VendorBill.BillDueDate, VendorBill.BillRef, VendorBill.LastUpdated, VendorBill.QBLinkID, VendorBill.SBALinkID, VendorBill.PTLinkID, VendorBill.MYOBLinkID, VendorBill.HasLinkedFiles, VendorBill.ApprovalStatus, VendorBill.SubmittedBy, VendorBill.ApprovedBy"
            ' The Jet provider needs Access functions (IIF, ISNULL, SWITCH); other providers get
            ' CONVERT and CASE instead.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                ' BillMemo is wrapped in MAX so it need not appear in the GROUP BY; Linked is 1
                ' when any of the four link IDs is set.
                lsSql &= ",MAX(CSTR(IIF(ISNULL(VendorBill.BillMemo),'',VendorBill.BillMemo))) AS BillMemo, MAX(SWITCH(Not (VendorBill.QBLinkID Is Null AND VendorBill.ptlinkid Is Null AND  VendorBill.MYOBLinkID Is Null AND VendorBill.SBAlinkID Is Null),1, (VendorBill.QBLinkID Is Null AND VendorBill.ptlinkid Is Null AND  VendorBill.MYOBLinkID Is Null AND VendorBill.SBAlinkID Is Null),0)) AS Linked "
            Else
                lsSql &= ",MAX(CONVERT(VARCHAR(8000),VendorBill.BillMemo)) AS BillMemo, Linked = MAX(CASE WHEN VendorBill.QBLinkID IS NULL AND VendorBill.ptlinkid Is Null AND  VendorBill.MYOBLinkID Is Null AND VendorBill.SBAlinkID Is Null THEN 0 ELSE 1 END) "
            End If


            ' The amount is the sum of cost rate times hours over the bill's time and expense
            ' rows.
            lsSql &= ", SUM(TECostRate*TEHours) AS VBAmount"

            ' The LEFT JOIN keeps bills that have no TimeExpense rows; their VBAmount comes back
            ' NULL.
            lsSql &= " FROM VendorBill LEFT JOIN TimeExpense ON VendorBill.VendorBillID = TimeExpense.VendorBillID"

            lsSql &= " GROUP BY VendorBill.VendorBillID,VendorBill.BillNumber, VendorBill.BillDate, VendorBill.VendorID, VendorBill.BillDueDate, VendorBill.BillRef, VendorBill.LastUpdated, VendorBill.QBLinkID, VendorBill.SBALinkID, VendorBill.PTLinkID, VendorBill.MYOBLinkID, VendorBill.HasLinkedFiles, VendorBill.ApprovalStatus, VendorBill.SubmittedBy, VendorBill.ApprovedBy"
            gridShowVendorBillsOnly.DataSource = Nothing
            gridShowVendorBillsOnly.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), lsSql)
            ' The page index must be set before DataBind, or the grid renders the wrong page.
            gridShowVendorBillsOnly.CurrentPageIndex = PageNumber
            gridShowVendorBillsOnly.DataBind()
            ' Runs after binding because it reads controls that binding creates in each row.
            fp_BindSubmitImages()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sets each row's status icon from its hidden approval value, using the Hashtable for the
    ''' tooltip text.
    ''' </summary>
    Private Sub fp_BindSubmitImages()
        Dim dgItem As DataGridItem = Nothing
        Dim hshValue As Hashtable
        Dim lrowcount As Integer
        Dim imgSubmit As Image
        Dim lsSubmitImage As String
        Dim lstooltip As String = ""

        hshValue = New Hashtable()
        hshValue.Add("0", "Un Submitted")
        hshValue.Add("1", "Submitted")
        hshValue.Add("2", "Approved")
        hshValue.Add("3", "Forwarded")
        hshValue.Add("4", "Rejected")

        Try
            For lrowcount = 0 To gridShowVendorBillsOnly.Items.Count - 1 Step 1
                If gridShowVendorBillsOnly.Items.Count = lrowcount Then
                    Exit For
                End If
                imgSubmit = DirectCast(gridShowVendorBillsOnly.Items.Item(lrowcount).FindControl("imgSubmit"), Image)

                If IsNothing(DirectCast(gridShowVendorBillsOnly.Items.Item(lrowcount).FindControl("HdnApprovalSatusValue"), HiddenField)) Then
                    ' A row without the hidden field is treated as status "0" (Un Submitted).
                    lsSubmitImage = "0"
                Else
                    lsSubmitImage = (CType(gridShowVendorBillsOnly.Items.Item(lrowcount).FindControl("HdnApprovalSatusValue"), HiddenField)).Value
                End If

                Select Case lsSubmitImage & ""
                    Case "1", "2", "3", "4", "0"
                        If Not imgSubmit Is Nothing Then
                            ' Codes 0 to 4 map straight to image files named after the code, e.g.
                            ' status "2" uses 2.png.
                            imgSubmit.ImageUrl = "~/images/Buttons/" & lsSubmitImage & ".png"
                            imgSubmit.ToolTip = CStr(hshValue.Item(lsSubmitImage))
                        End If
                    Case Else
                        If Not imgSubmit Is Nothing Then
                            ' Any other status hides the icon.
                            CType(gridShowVendorBillsOnly.Items.Item(lrowcount).FindControl("imgSubmit"), Image).Visible = False
                        End If
                End Select

            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Shows only the previous-bills grid and swaps the tab images. The "VbNormalHoverPrevTab"
    ''' image set here is later read by lnkViewGeneralTab_Click as the sign that this tab is active.
    ''' </summary>
    Private Sub lnkEPreviousBillsTab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkEPreviousBillsTab.Click
        PanelAdEditSFSdetail.Style.Add("display", "none")
        PanelAdEditSFSdetail.Style.Add("display", "none")
        LblDetails.Style.Add("display", "none")
        hrDetails.Style.Add("display", "none")
        Panel2.Style.Add("display", "none")
        Panel1.Style.Add("display", "none")
        gridVendorBills.Style.Add("display", "none")

        gridShowVendorBillsOnly.Style.Add("display", "block")

        PanelViewPreviousBillsTab.BackImageUrl = "../Images/skins/VbNormalHoverPrevTab.gif"
        PanelViewGeneralTab.BackImageUrl = "../Images/skins/VbSelectedGenTab.gif"

        PanelViewPreviousBillsTab.CssClass = "BQTabElementInsideVB"
        PanelViewGeneralTab.CssClass = "BQTabElementInsideVB"

        Dim ctlControl As Control
        Dim ctlWebControl As WebControl
        ' Disables every web control in the bottom toolbar except Close and Help, and points Help
        ' at the previous-bills topic.
        For Each ctlControl In pnlBottom.Controls 'the container of your controls
            If TypeOf ctlControl Is WebControl Then
                ctlWebControl = CType(ctlControl, WebControl)
                If ctlControl.ID.Equals("cmdClose") Or ctlControl.ID.Equals("lnkClose") Or ctlControl.ID.Equals("lnkHelp") Or ctlControl.ID.Equals("cmdHelp") Then
                    ctlWebControl.Enabled = True
                    cmdClose.ToolTip = "Close"
                    lnkClose.ToolTip = "Close"
                    lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Vendor_Bills_-_View_Previous_Bills_Tab.htm',false)")
                    cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Vendor_Bills_-_View_Previous_Bills_Tab.htm',false)")
                Else
                    ctlWebControl.Enabled = False
                End If
            End If
        Next
    End Sub

    Private Sub lnkViewGeneralTab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkViewGeneralTab.Click
        ' Resets the counter that gridShowVendorBillsOnly_SelectedIndexChanged uses to detect the
        ' first selection.
        ViewState("CheckPreviousTab_IsClickedFirstTime") = 0
        pnlBottom.Enabled = True
        lnkWorkFlow.Enabled = True
        cmdWorkFlow.Enabled = True

        cmdHelp.Enabled = True
        lnkHelp.Enabled = True

        ' New, Import and Submit follow the session permissions again after the previous-bills tab
        ' disabled them.
        cmdNew.Enabled = CBool(Session("giVB_AllowAddNew"))
        lnkNew.Enabled = CBool(Session("giVB_AllowAddNew"))

        cmdTD.Enabled = CBool(Session("giVB_AllowImport"))
        lnkTD.Enabled = CBool(Session("giVB_AllowImport"))

        cmdSubmit.Enabled = CBool(Session("giVB_AllowSubmit"))
        lnkSubmit.Enabled = CBool(Session("giVB_AllowSubmit"))

        ' A selected previous bill means the editor and lines grid are shown again as they stand.
        If gridShowVendorBillsOnly.SelectedIndex <> -1 Then
            Panel1.Style.Add("display", "block")
            gridVendorBills.Style.Add("display", "block")

            gridShowVendorBillsOnly.Style.Add("display", "none")

            PanelViewGeneralTab.BackImageUrl = "../Images/skins/VbNormalHoverGenTab.gif"
            PanelViewPreviousBillsTab.BackImageUrl = "../Images/skins/VbSelectedPrevTab.gif"

            PanelViewPreviousBillsTab.CssClass = "BQTabElementInsideVB"
        ElseIf PanelViewPreviousBillsTab.BackImageUrl = "../Images/skins/VbNormalHoverPrevTab.gif" Then
            gridShowVendorBillsOnly.Style.Add("display", "none")

            PanelViewGeneralTab.BackImageUrl = "../Images/skins/VbNormalHoverGenTab.gif"
            PanelViewPreviousBillsTab.BackImageUrl = "../Images/skins/VbSelectedPrevTab.gif"

            PanelViewPreviousBillsTab.CssClass = "BQTabElementInsideVB"
            Panel1.Style.Add("display", "block")
            ' Returning from the previous-bills tab without a selection starts a new bill.
            lnkNew_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub gridShowVendorBillsOnly_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridShowVendorBillsOnly.Init
        ' Formats column 5 as an amount during Init, before any binding uses the column.
        gf_ApplyDecimalFormatterToGridColumn(New Object() {gridShowVendorBillsOnly.Columns(5)}, New Object() {"Amount"}, False)
    End Sub

    Private Sub gridShowVendorBillsOnly_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridShowVendorBillsOnly.ItemCreated
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(2).ToolTip = "Vendor Bill Number"
            e.Item.Cells(3).ToolTip = "Vendor Bill Date"
            e.Item.Cells(4).ToolTip = "Vendor ID"
        End If
    End Sub

    Private Sub gridShowVendorBillsOnly_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridShowVendorBillsOnly.PageIndexChanged
        ' The DataGrid does not page itself, so the new index is stored and the data is fetched
        ' again.
        gridShowVendorBillsOnly.CurrentPageIndex = e.NewPageIndex
        fp_fillPreviouTabVendorBillgrid(e.NewPageIndex)
    End Sub

    Protected Sub gridShowVendorBillsOnly_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridShowVendorBillsOnly.SelectedIndexChanged
        pnlBottom.Enabled = True
        lnkWorkFlow.Enabled = True
        cmdWorkFlow.Enabled = True

        cmdHelp.Enabled = True
        lnkHelp.Enabled = True
        ' A missing ViewState value counts as zero, so the first selection after a reset gives 1.
        ViewState("CheckPreviousTab_IsClickedFirstTime") = ViewState("CheckPreviousTab_IsClickedFirstTime") + 1
        If ViewState("CheckPreviousTab_IsClickedFirstTime") = 1 Then
            ' The first selection loads the bill through LnkBtnViewVB_Click using the bill number
            ' from the row's link.
            txtBillNo.Text = DirectCast(gridShowVendorBillsOnly.SelectedItem.FindControl("LnkBillNumber"), LinkButton).Text
            Me.ViewState("txtBillNo") = txtBillNo.Text
            LnkBtnViewVB_Click(Nothing, Nothing)
            Panel1.Style.Add("display", "block")
            gridShowVendorBillsOnly.Style.Add("display", "none")

            PanelViewGeneralTab.BackImageUrl = "../Images/skins/VbNormalHoverGenTab.gif"
            PanelViewPreviousBillsTab.BackImageUrl = "../Images/skins/VbSelectedPrevTab.gif"
            PanelViewPreviousBillsTab.CssClass = "BQTabElementInsideVB"
        Else
            Panel1.Style.Add("display", "block")
            gridShowVendorBillsOnly.Style.Add("display", "none")

            PanelViewGeneralTab.BackImageUrl = "../Images/skins/VbNormalHoverGenTab.gif"
            PanelViewPreviousBillsTab.BackImageUrl = "../Images/skins/VbSelectedPrevTab.gif"

            PanelViewPreviousBillsTab.CssClass = "BQTabElementInsideVB"
            txtBillNo.Text = DirectCast(gridShowVendorBillsOnly.SelectedItem.FindControl("LnkBillNumber"), LinkButton).Text
            Me.ViewState("txtBillNo") = txtBillNo.Text
            ' Later selections reload the bill through txtBillNo_TextChanged and re-enable New by
            ' permission.
            txtBillNo_TextChanged(Nothing, Nothing)

            cmdNew.Enabled = CBool(Session("giVB_AllowAddNew"))
            lnkNew.Enabled = CBool(Session("giVB_AllowAddNew"))
        End If
    End Sub

    Private Sub gridPORecv_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridPORecv.ItemDataBound
        If e.Item.ItemType = ListItemType.Header Then
            If e.Item.FindControl("chkSelAll") IsNot Nothing Then
                ' Links the header checkbox to the client function selectAllChk, passing its
                ' client ID, the row checkbox ID "chkSel" and the grid name.
                CType(e.Item.FindControl("chkSelAll"), CheckBox).Attributes.Add("onclick", "javascript: selectAllChk('" + CType(e.Item.FindControl("chkSelAll"), CheckBox).ClientID + "','chkSel','gridPORecv',2);")
            End If
        End If
    End Sub

    Private Sub grdFrmTE_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdFrmTE.ItemDataBound
        If e.Item.ItemType = ListItemType.Header Then
            If e.Item.FindControl("chkSelAll") IsNot Nothing Then
                ' Same select-all setup as gridPORecv, aimed at the grdFrmTE rows.
                CType(e.Item.FindControl("chkSelAll"), CheckBox).Attributes.Add("onclick", "javascript: selectAllChk('" + CType(e.Item.FindControl("chkSelAll"), CheckBox).ClientID + "','chkSel','grdFrmTE',2);")
            End If
        End If
    End Sub
End Class
