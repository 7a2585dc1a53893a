' Handles the employee view page's close, new-record, print, save and pre-render work, mostly
' driven by session values. Close clears a session flag and redirects to the employee list,
' carrying the page number, previous row index and status filter. New resets the form and sets
' buttons from session permission flags. Save picks insert or update from the session mode and
' whether the ID box is editable. Print opens either a named report through a shared helper or a
' performance report filtered on the current ID. PreRender rewires client scripts and rate-field
' access on every request.
#Region "Imports"
Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
#End Region
Partial Class Employee_EmployeeView
    Inherits System.Web.UI.Page
    
#Region "Events"

#Region "lnkClose_Click"
    ''' <summary>
    ''' The list page gets rowIndex as the stored RowIndexForSelection minus one, so a stored 5
    ''' sends rowIndex=4. CInt of an empty ViewState entry gives 0, which sends -1. The status
    ''' filter is the trimmed text of the selected dropdown item.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click

        Session("ViewBYAssign") = ""
        Response.Redirect("Employee.aspx?CurrentPageNo=" & Me.ViewState("CurrentPageNo") & "&rowIndex=" & (CInt(Me.ViewState("RowIndexForSelection")) - 1) & "&Status=" & ddEmpStatus.SelectedItem.Text.Trim())

    End Sub
    ''' <summary>
    ''' Does the same work as cmdClose_Click, so a change to the redirect has to be made in both
    ''' handlers.
    ''' </summary>
    Public Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click

        Session("ViewBYAssign") = ""
        Response.Redirect("Employee.aspx?CurrentPageNo=" & Me.ViewState("CurrentPageNo") & "&rowIndex=" & (CInt(Me.ViewState("RowIndexForSelection")) - 1) & "&Status=" & ddEmpStatus.SelectedItem.Text.Trim())
    End Sub
#End Region

#Region "DD's Events"


#End Region

#End Region

#Region "Functions"
    ''' <summary>
    ''' On Error Resume Next lets every later step run even if an earlier one throws. The session is
    ''' cleared before the client script that calls LogoutNavigator is registered, and that function
    ''' must exist in the page's client script.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        On Error Resume Next
        dt = Nothing
        fp_KillSessionVariables()
        Me.SmartNavigation = False
        Me.Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
#Region "Session Variables"
    ''' <summary>
    ''' Clears the form values cached in session under keys named after the controls, plus EmpMode
    ''' and custom labels 1 to 12. Label 0 is kept. Removing a key that is not present does nothing.
    ''' A new session-backed field needs its own line here, or its value survives into the next
    ''' visit.
    ''' </summary>
    Private Sub fp_KillSessionVariables()
        Session.Remove("txtEmpID")
        Session.Remove("IsVendor")
        Session.Remove("txtEmpSS")
        Session.Remove("ddEmpSalute")
        Session.Remove("txtEmpFName")
        Session.Remove("txtEmpMI")
        Session.Remove("txtEmpLName")
        Session.Remove("ddEmpDep")
        Session.Remove("ddEmpTitle")
        Session.Remove("txtEmpStreet")
        Session.Remove("txtEmpstreet2")
        Session.Remove("txtEmpCity")
        Session.Remove("txtEmpState")
        Session.Remove("txtEmpZip")
        Session.Remove("txtEmpCountry")
        Session.Remove("txtEmpPhone")
        Session.Remove("txtMobNo")
        Session.Remove("txtEmpExt")
        Session.Remove("txtEmpFax")
        Session.Remove("txtEmpEmail")
        Session.Remove("txtEmpOther1")
        Session.Remove("txtEmpOther2")
        Session.Remove("ddEmpManager")
        Session.Remove("ddEmpStatus")
        Session.Remove("ddEmpSecurity")
        Session.Remove("chkEmpBQUser")
        Session.Remove("txtEmpMemo")
        Session.Remove("ddEmpRole")
        Session.Remove("ddSubmitTo")
        Session.Remove("txtEmpBR")
        Session.Remove("txtEmpBROT")
        Session.Remove("txtEmpCR")
        Session.Remove("txtEmpCROT")
        Session.Remove("txtOverHeadMult")
        Session.Remove("ddEmpPayPeriod")
        Session.Remove("txtEmpPayAmt")
        Session.Remove("chkEmpAutoDep")
        Session.Remove("txtEmpAccNo")
        Session.Remove("txtEmpBankRoute")
        Session.Remove("ddHireMonth")
        Session.Remove("ddHireDay")
        Session.Remove("ddHireYear")
        Session.Remove("ddRaiseMonth")
        Session.Remove("ddRaiseDay")
        Session.Remove("ddRaiseYear")
        Session.Remove("ddReleaseMonth")
        Session.Remove("ddReleaseDay")
        Session.Remove("ddReleaseYear")
        Session.Remove("txtEmpPensPerc")
        Session.Remove("txtEmpPensAmt")
        Session.Remove("txtEmpMedPens")
        Session.Remove("txtEmpMedAmt")
        Session.Remove("txtEmpDentalPens")
        Session.Remove("txtEmpDentalAmt")
        Session.Remove("txtEmpVisionPerc")
        Session.Remove("txtEmpVisionAmt")
        Session.Remove("txtEmpDeferPerc")
        Session.Remove("txtEmpDeferAmt")
        Session.Remove("txtEmpCafPerc")
        Session.Remove("txtEmpCafAmt")
        Session.Remove("txtEmpDedAmt1Perc")
        Session.Remove("txtEmpDedAmt1Amt")
        Session.Remove("txtEmpDedAmt2Perc")
        Session.Remove("txtEmpDedAmt2Amt")
        Session.Remove("txtEmpFedStatus")
        Session.Remove("txtEmpFedAllow")
        Session.Remove("txtEmpFedExtra")
        Session.Remove("chkEmpDeffered")
        Session.Remove("chkEmpFuta")
        Session.Remove("chkEmpIncTax")
        Session.Remove("chkEmpMEdicare")
        Session.Remove("chkEmpSocSec")
        Session.Remove("chkEmpPension")
        Session.Remove("txtEmpStateStatus")
        Session.Remove("txtEmpStateAllow")
        Session.Remove("txtEmpStateExtra")
        Session.Remove("txtEmpStateDI")
        Session.Remove("txtStateUnemp")
        Session.Remove("txtEmpStateW2")
        Session.Remove("txtStateWith")
        Session.Remove("txtEmpLocalStatus")
        Session.Remove("txtEmpLocalAllow")
        Session.Remove("txtEmpLocalW2")
        Session.Remove("txtEmpStateDis")
        Session.Remove("txtEmpStateUnemp")
        Session.Remove("txtEmpStateWith")
        Session.Remove("txtEmpStateMisc")
        Session.Remove("txtEmpDetFName")
        Session.Remove("txtempRelation")
        Session.Remove("txtEmpPh")
        Session.Remove("txtEmpVacc")
        Session.Remove("txtEmpHol")
        Session.Remove("txtEmpSick")
        Session.Remove("txtEmpOthHour1")
        Session.Remove("txtEmpOthHour2")
        Session.Remove("txtEmpPerDay")
        Session.Remove("txtEmpPerWeek")
        Session.Remove("chkEmpAutoOvertime")
        Session.Remove("chkEmpDate")
        Session.Remove("ddRemindMonth")
        Session.Remove("ddRemindDay")
        Session.Remove("ddRemindYear")
        Session.Remove("ddNxtRemindMonth")
        Session.Remove("ddNxtRemindDay")
        Session.Remove("ddNxtRemindYearh")
        Session.Remove("chkEmpRemind")
        Session.Remove("txtEmpRemindMess")
        Session.Remove("txtEmpOther3")
        Session.Remove("txtEmpOther4")
        Session.Remove("txtEmpOther5")
        ' With EmpMode gone, the next save takes the non-Edit branch of fp_SaveData.
        Session.Remove("EmpMode")
        Session.Remove("txtCTHrs")
        Session.Remove("ddCTFreq")
        Session.Remove("gs_Employee_CusLabels_1")
        Session.Remove("gs_Employee_CusLabels_2")
        Session.Remove("gs_Employee_CusLabels_3")
        Session.Remove("gs_Employee_CusLabels_4")
        Session.Remove("gs_Employee_CusLabels_5")
        Session.Remove("gs_Employee_CusLabels_6")
        Session.Remove("gs_Employee_CusLabels_7")
        Session.Remove("gs_Employee_CusLabels_8")
        Session.Remove("gs_Employee_CusLabels_9")
        Session.Remove("gs_Employee_CusLabels_10")
        Session.Remove("gs_Employee_CusLabels_11")
        Session.Remove("gs_Employee_CusLabels_12")

    End Sub

#End Region

#Region "New"
    ''' <summary>
    ''' PanelToShow 1 selects the general panel, while PreRender's rate script sets the same hidden
    ''' field to 2. New stays disabled after the form is reset and layout is applied. fp_Save and
    ''' fp_SaveData re-enable it once a save runs.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        PanelToShow.Text = 1
        fp_ClickNew()
        fp_HideShowControls()
        cmdNew.Enabled = False
        lnkNew.Enabled = False
    End Sub
    Private Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        ' Passing Nothing is harmless because cmdNew_Click reads neither sender nor e.
        cmdNew_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Clone and Assign are disabled, and their onclick attributes are removed so the client links
    ''' run no script for a record not yet saved.
    ''' </summary>
    Private Sub fp_ClickNew()

        cmdClone.Enabled = False
        lnkClone.Enabled = False
        lnkClone.Attributes.Remove("onclick")
        ViewState("fsLastNSS") = ""
        ' Permission flags come from session through CBool, so a missing key gives Nothing, which
        ' converts to False and disables the button.
        cmdGroup.Enabled = CBool(Session("AllowGroupToUse_Emp"))
        lnkGroup.Enabled = CBool(Session("AllowGroupToUse_Emp"))
        cmdSave.Enabled = CBool(Session("AllowAddNew_Emp"))
        lnkSave.Enabled = CBool(Session("AllowAddNew_Emp"))
        ' Session values are processed before EmpMode and the ID are set, so the blank ID and New
        ' mode written below take effect after that call.
        fp_ProcessSessionVariables(True, False, "")
        Session("EmpMode") = "New"
        Session("txtEmpID") = ""
        ' An enabled, yellow ID box marks the record as new. fp_Save uses the Enabled state to
        ' choose insert over update.
        txtEmpID.Enabled = True
        txtEmpID.BackColor = Drawing.Color.LightYellow
        fp_chkMask()
        fp_chkMaskMob()
        ' Standard week and day hours are read from settings, and "0" is the default when a
        ' setting is absent.
        txtEmpPerWeek.Text = gf_GetSettings(Session("cnGlobal"), "FRMEMP_STDWEEKHRS", "0", False, "")
        txtEmpPerDay.Text = gf_GetSettings(Session("cnGlobal"), "FRMEMP_STDDAYHRS", "0", False, "")
        lnkAssign.Enabled = False
        lnkAssign.Attributes.Remove("onclick")
        fp_FillReminderForDD()
        fp_SetDefaultCulture()
        fp_EnableDisableControls()


    End Sub

    ''' <summary>
    ''' Returns False and shows an alert when the ID appears as a manager in the Client or Project
    ''' table, and True otherwise. Any non-empty scalar result counts as a match.
    ''' </summary>
    Private Function lf_IsEmpManager(ByVal strID As String) As Boolean
        Dim sMessage As String = Nothing
        Dim sSql As String
        ' Doubling single quotes keeps the ID a single SQL literal, so O'Neil becomes 'O''Neil'.
        sSql = "SELECT EmployeeID FROM Client WHERE EmployeeID = '" & Replace(strID, "'", "''") & "';"
        If gf_ExecuteQueryScalar(sSql, Session("cnGlobal")) <> "" Then
            sMessage = "The " & Session("gs_Employee_CusLabels_0") & " is assigned as a " & Session("Client_CustomLabel") & " manager.Before deleting the " & Session("gs_Employee_CusLabels_0") & ",you should first assign a different " & Session("Client_CustomLabel") & " manager."
        End If
        sSql = "SELECT EmployeeID FROM Project WHERE EmployeeID = '" & Replace(strID, "'", "''") & "';"
        If gf_ExecuteQueryScalar(sSql, Session("cnGlobal")) <> "" Then
            ' When both tables match, the Client text is replaced by one combined message naming
            ' both manager roles, so only one alert is shown.
            If Not sMessage Is Nothing Then
                sMessage = "The " & Session("gs_Employee_CusLabels_0") & " is assigned as a " & Session("gs_Project_CusLabels_0") & " manager and " & Session("Client_CustomLabel") & " manager.Before deleting the " & Session("gs_Employee_CusLabels_0") & ",you should first assign a different " & Session("gs_Project_CusLabels_0") & " manager " & " and " & Session("Client_CustomLabel") & " manager."
            Else
                sMessage = "The " & Session("gs_Employee_CusLabels_0") & " is assigned as a " & Session("gs_Project_CusLabels_0") & " manager.Before deleting the " & Session("gs_Employee_CusLabels_0") & ",you should first assign a different " & Session("gs_Project_CusLabels_0") & " manager."
            End If

        End If
        If Not sMessage Is Nothing Then
            Alert.Show(sMessage, "alert")
            Return False
        Else
            Return True
        End If
    End Function
#End Region

#Region "Session Variables"

    ''' <summary>
    ''' The image button and the link open the same master-file report with identical arguments, and
    ''' both stay in step.
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        gp_OpenReport("Employee Master File(Details)", Session, Me.Page, True, False)
    End Sub
    Private Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        gp_OpenReport("Employee Master File(Details)", Session, Me.Page, True, False)
    End Sub
    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnPrint.Click
        ' The performance report uses its own routine rather than gp_OpenReport, because it
        ' filters on the employee currently shown.
        Call fp_PrintPerformanceTabReport()
    End Sub
    Private Sub LinkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkPrint.Click
        Call fp_PrintPerformanceTabReport()
    End Sub

    ''' <summary>
    ''' Builds a report selection on the current ID, asks gp_PrintReportNET to prepare the report,
    ''' and then either alerts its message or opens the viewer window.
    ''' </summary>
    Private Sub fp_PrintPerformanceTabReport()
        Dim sSelectionFormula As String = ""
        Dim sReportName As String
        Dim aReportSections(), aReportParams() As String
        Dim x, mMsg As String
        sReportName = ""
        Dim PV_ParamName As String = "{?PARAM"
        mMsg = ""
        x = ""
        Dim n As Short = 0
        ' Quotes are doubled so an ID such as O'Neil yields ({Employee.EmployeeID} = 'O''Neil').
        sSelectionFormula = "({Employee.EmployeeID} = '" & Replace(txtEmpID.Text, "'", "''") & "')"
        Try
            ' The report file sits in an Employee subfolder under the session's ReportsPath.
            sReportName = Session("ReportsPath") & "\Employee" & "\" & "Employee Performance Tab.rpt"
            Dim strName As String = System.IO.Path.GetFileNameWithoutExtension(sReportName)
            Dim NewStr As String = strName
            ' Stripping spaces and punctuation turns "Employee Performance Tab" into
            ' "EmployeePerformanceTab", a plain name for the window.open target. Repeated prints
            ' of this report then reuse one browser window.
            NewStr = Replace(NewStr, " ", "")
            NewStr = Replace(NewStr, "(", "")
            NewStr = Replace(NewStr, ")", "")
            NewStr = Replace(NewStr, "-", "")
            NewStr = Replace(NewStr, ",", "")
            NewStr = Replace(NewStr, "-", "")
            NewStr = Replace(NewStr, "&", "")
            NewStr = Replace(NewStr, "+", "")
            mMsg = gp_PrintReportNET("PV", sReportName, sSelectionFormula, n, aReportSections, aReportParams, "", True, "", False, Nothing, "", False, False, "", Nothing, "", "")
            ' An empty return opens the viewer. The text "False" is ignored silently, and any
            ' other text is shown as an alert.
            If (mMsg <> "") Then
                If Not mMsg = "False" Then
                    ' JavaScriptStringEncode stops quotes or line breaks in the message from
                    ' ending the script literal early.
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> alert('" & System.Web.HttpUtility.JavaScriptStringEncode(mMsg) & "' ); </script>")
                End If
            Else
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "MyWin", "<script language=Javascript> var RptWnd=window.open('../ReportCenter/Report_View.aspx','" + NewStr + "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
        End Try
    End Sub
#End Region


#Region "Save"
    ''' <summary>
    ''' Returns without saving when the client has left hdnFSDirectMulti at "true" and
    ''' hdnConfirmStatus at "false". Both are exact, case-sensitive string comparisons.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        'If we are moving from Edit mode to any other mode,ask for Pop to Confirm the changes check box here.
        If Me.hdnConfirmStatus.Value = "false" And Me.hdnFSDirectMulti.Value = "true" Then
            Exit Sub
        End If

        fp_SaveData()

    End Sub
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ' Passing Nothing is harmless because cmdSave_Click reads only hidden fields.
        cmdSave_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' The ID box is locked only when fp_SaveRecord reports success, so a failed insert leaves the
    ''' ID editable for another try. New is re-enabled either way.
    ''' </summary>
    Private Sub fp_Save()
        'To Save a new Record
        If txtEmpID.Enabled = True Then
            Session("txtEmpID") = txtEmpID.Text
            If fp_SaveRecord() Then
                txtEmpID.Enabled = False
            End If
            cmdNew.Enabled = CBool(Session("AllowAddNew_Emp"))
            lnkNew.Enabled = CBool(Session("AllowAddNew_Emp"))
        Else
            fp_Update()
        End If
    End Sub

    ''' <summary>
    ''' Edit mode always updates. Any other mode goes through fp_Save, which chooses insert or
    ''' update from the ID box state. In the new branch the ID box is locked only when it holds
    ''' text.
    ''' </summary>
    Private Sub fp_SaveData()
        If Session("EmpMode") = "Edit" Then
            Session("txtEmpID") = txtEmpID.Text.Trim
            fp_GeneralUpdate()
            fp_HideShowControls()
            txtEmpID.Enabled = False
            txtEmpID.BackColor = Drawing.Color.LightGray
            cmdSave.Enabled = CBool(Session("AllowUpdate_Emp"))
            lnkSave.Enabled = CBool(Session("AllowUpdate_Emp"))
        Else
            Session("txtEmpID") = txtEmpID.Text.Trim
            fp_Save()
            fp_HideShowControls()
            If txtEmpID.Text.Trim <> "" Then
                txtEmpID.Enabled = False
            End If

            cmdNew.Enabled = CBool(Session("AllowAddNew_Emp"))
            lnkNew.Enabled = CBool(Session("AllowAddNew_Emp"))
        End If
    End Sub
    ''' <summary>
    ''' Locks and grays the ID box after an update, the same as the Edit branch of fp_SaveData, so
    ''' the key cannot change for an existing record.
    ''' </summary>
    Protected Sub fp_Update()
        Session("txtEmpID") = txtEmpID.Text
        fp_GeneralUpdate()
        txtEmpID.Enabled = False
        txtEmpID.BackColor = Drawing.Color.LightGray
    End Sub
#End Region


    ''' <summary>
    ''' Runs on every request just before rendering, so the client attributes set here are applied
    ''' again after each postback.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim strScript As String

        ' The manager list lookup passes flts=True or flts=False to the client lookup, matching
        ' chkFilters.
        If chkFilters.Checked Then
            lstcmbEmpMgr.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=1&ReqObj=0&reqtextbxName=txtMangr&flts=True','divFullList','txtMangr');")
        Else
            lstcmbEmpMgr.Attributes.Add("OnClick", "javascript:GetFullList('txtBx=1&ReqObj=0&reqtextbxName=txtMangr&flts=False','divFullList','txtMangr');")
        End If
        cmdPrint.Enabled = CBool(Session("AllowToUse_Emp"))
        lnkPrint.Enabled = CBool(Session("AllowToUse_Emp"))
        ' Typed text containing '[' is cleared before the lookup runs. Browser autocomplete is
        ' switched off so its suggestions do not cover the match list.
        txtMangr.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsEmp(this,event)")
        txtMangr.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtMangr')")
        txtMangr.Attributes.Add("autocomplete", "off")
        ' Custom fields are rebuilt and rendered on each request.
        objCustomUIEmployee.CreateCustomList()
        objCustomUIEmployee.RenderCustomFields("")
        ' When a button is disabled, removing the onclick from its paired link keeps the link from
        ' running client script.
        If cmdTasks.Enabled = False Then
            lnkTasks.Attributes.Remove("onclick")
        End If
        If cmdClone.Enabled = False Then
            lnkClone.Attributes.Remove("onclick")
        End If
        ' Rate restrictions apply only when reading rates is not allowed, security is on, and the
        ' user ID is not SUPERVISOR in any letter case.
        If Session("AllowReadRate_Emp") = False AndAlso Session("gb_SecurityOn") = True AndAlso Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            ' In New mode the rate panel opens and the four rate boxes are enabled, so rates can
            ' be entered for a new employee even without read permission.
            If Session("EmpMode") = "New" Then
                btnEmpRate.Attributes.Add("onclick", "javascript: showRateAllowancePanel();document.getElementById('PanelToShow').value=2;return false;")
                txtEmpBR.Enabled = True
                txtEmpBROT.Enabled = True
                txtEmpCR.Enabled = True
                txtEmpCROT.Enabled = True
            Else
                If CBool(Session("AllowReadRate_Emp").ToString) = True Then
                    btnEmpRate.Attributes.Add("onclick", "javascript: showRateAllowancePanel();document.getElementById('PanelToShow').value=2;return false;")
                Else
                    ' Removing the onclick disables the rate button, and the startup script
                    ' switches back to the general panel with PanelToShow set to 1.
                    btnEmpRate.Attributes.Remove("onclick")
                    strScript = "<script language=Javascript>showGeneralPanel();document.getElementById('PanelToShow').value=1; </script>"
                    Me.Page.ClientScript.RegisterStartupScript(GetType(Employee_EmployeeView), "ShowGenTab", strScript)

                End If
            End If
        End If

    End Sub

#End Region

End Class
