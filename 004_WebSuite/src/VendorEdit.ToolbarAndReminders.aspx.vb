' Drives the toolbar and reminder parts of the vendor edit page: the New, Save, Print and Help
' buttons with their link twins, the cancel and new reset path, the pre-render wiring of client
' scripts, and the grid that picks reminder recipients. State is shared through Session keys.
' EmpMode decides between update and insert on save, and permission flags such as
' AllowAddNew_Vendor decide which buttons are enabled. A New click runs fp_ClickNew, which first
' resets through fp_CancelCP and then loads default hours, the reminder grid and zeroed
' statistics. Page_PreRender runs after these handlers and strips client click scripts from links
' whose image buttons ended up disabled.
#Region "Imports"

Imports System
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.IO
Imports System.Math
Imports System.Web.Mail
Imports System.Web.UI.DataVisualization.Charting
Imports System.Data
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Security

#End Region

Partial Public Class Vendor_VendorEdit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Drops every per-record form value kept in Session, plus EmpMode, the twelve custom label
    ''' keys and the read/update/delete-all permission key, so a later load starts from nothing.
    ''' Removing a key that is not present leaves the session unchanged, so the order and repetition
    ''' of these calls do not matter.
    ''' </summary>
    Private Sub fp_KillSessionVariables()
        Session.Remove("txtEmpID")
        Session.Remove("IsVendor")
        Session.Remove("txtEmpSS")
        Session.Remove("ddEmpName")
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
        Session.Remove("EmpMode")

        ' Hour and frequency values are kept separately from the main field list but are cleared
        ' the same way.
        Session.Remove("txtCTHrs")
        Session.Remove("ddCTFreq")

        ' Custom label captions are cached per session under numbered keys 1 to 12, and each one
        ' is removed.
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

        Session.Remove("AllowReadUpdateDeleteAll_Emp")

    End Sub

    ''' <summary>
    ''' Resets the page to a blank new-record state without the full disabling that fp_ClickNew
    ''' performs. Clone is switched off, while Group, Save and New follow the session permission
    ''' flags, which are implicitly converted to Boolean.
    ''' </summary>
    Public Sub fp_CancelCP()
        'BEGIN CANCEL ROUTINE
        cmdClone.Enabled = False
        lnkClone.Enabled = False

        ' Removing the link's client click script keeps it from firing on the browser even though
        ' the link is disabled. Page_PreRender repeats this whenever cmdClone is disabled.
        lnkClone.Attributes.Remove("onclick")

        cmdGroup.Enabled = Session("AllowGroupToUse_Emp") 'Update
        lnkGroup.Enabled = Session("AllowGroupToUse_Emp") 'Update

        cmdSave.Enabled = Session("AllowAddNew_Vendor") 'Save
        lnkSave.Enabled = Session("AllowAddNew_Vendor") 'Save

        cmdNew.Enabled = Session("AllowAddNew_Vendor") 'Update
        lnkNew.Enabled = Session("AllowAddNew_Vendor") 'Update

        ' Clears the form through the shared session-field routine before EmpMode is set, so the
        ' routine sees the state of the previous record.
        fp_ProcessSessionVariables(True, False, "")

        ' Marking the mode as New makes the next cmdSave_Click take the insert branch, which calls
        ' fp_SaveRecord, instead of fp_GeneralUpdate.
        Session("EmpMode") = "New" 'treat as new without calling fp_Click new which would Disable everything 
        Session("txtEmpID") = ""

        ' The hidden field hdnVenEditFocus is set by client script. The manager box's onkeyup
        ' handler writes 2, which still lets the ID box take focus, while a value of 1 leaves
        ' focus where the browser put it.
        If CDbl(Request.Form("hdnVenEditFocus")) <> 1 Then txtEmpID.Focus()


        txtEmpID.BackColor = System.Drawing.Color.LightYellow
        ' Convert-to-employee follows the employee add permission here, but fp_ClickNew turns it
        ' off again after calling this routine.
        lnkCovertToEmp.Enabled = Session("AllowAddNew_Emp")
        'END CANCEL ROUTINE

    End Sub

    ''' <summary>
    ''' The sender and event arguments are never read, which is why lnkNew_Click can pass Nothing
    ''' for both.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        '------------------------------------------------------------------------------------------
        ' Procedure   : cmdNew_Click
        ' DateTime    : 3/17/2005 17:28
        '------------------------------------------------------------------------------------------

        PanelToShow.Text = 1
        ' fp_ClickNew must run before fp_HideShowControls, so that the panel and controls are
        ' shown for the freshly reset record.
        fp_ClickNew()
        fp_HideShowControls()

        ' New stays disabled while the blank record is pending. cmdSave_Click enables it again
        ' from AllowAddNew_Vendor after an insert-mode save.
        cmdNew.Enabled = False
        lnkNew.Enabled = False

        txtEmpID.Focus()

    End Sub

    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        '------------------------------------------------------------------------------------------
        ' Procedure   : lnkNew_Click
        ' DateTime    : 3/17/2005 17:29
        '------------------------------------------------------------------------------------------

        cmdNew_Click(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Full new-record setup, which layers extra steps on top of fp_CancelCP. Because several
    ''' assignments repeat what that routine just did, the later values here are the ones that
    ''' stand.
    ''' </summary>
    Private Sub fp_ClickNew()

        fp_CancelCP()

        cmdGroup.Enabled = Session("AllowGroupToUse_Emp") 'Update
        lnkGroup.Enabled = Session("AllowGroupToUse_Emp") 'Update

        cmdSave.Enabled = Session("AllowAddNew_Vendor") 'Save
        lnkSave.Enabled = Session("AllowAddNew_Vendor") 'Save

        fp_ProcessSessionVariables(True, False, "")

        Session("EmpMode") = "New"
        Session("txtEmpID") = ""

        txtEmpID.Enabled = True

        txtEmpID.Focus()

        txtEmpID.BackColor = System.Drawing.Color.LightYellow
        ' This must come after fp_CancelCP, which had enabled the link from AllowAddNew_Emp. A
        ' record that has not been saved yet cannot be converted.
        lnkCovertToEmp.Enabled = False
        ' Standard week and day hours come from stored settings read through the global
        ' connection, with "0" used when the setting is absent.
        txtEmpPerWeek.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEMP_STDWEEKHRS", "0", False, "")
        txtEmpPerDay.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEMP_STDDAYHRS", "0", False, "")

        ' Order of the final steps: load the recipient grid with nothing selected, zero the
        ' statistics labels, then let fp_EnableDisableControls adjust control states for the new
        ' mode.
        fp_FillReminderForDD()
        fp_SetDefaultCulture()
        fp_EnableDisableControls()
    End Sub

    ''' <summary>
    ''' Returns False, and queues a browser alert, when the ID is recorded as EmployeeID in Client
    ''' or in Project. For example, an ID found in Client stops at the first check, so only the
    ''' client-manager alert is registered. True means neither table references the ID.
    ''' </summary>
    Private Function lf_IsEmpManager(ByVal strID As String) As Boolean

        Dim strSQL As String

        ' Single quotes in the ID are doubled, so O'Neil becomes O''Neil inside the literal. Any
        ' non-empty scalar counts as a match.
        strSQL = "SELECT EmployeeID FROM Client WHERE EmployeeID = '" & Replace(strID, "'", "''") & "';"
        If gf_ExecuteQueryScalar(strSQL, Session("cnGlobal")) <> "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> alert('The Employee is currently assigned as Client Manager :It is recommended that you make this employee as Inactive instead of deleting the record.'); </script>")
            Return False
        End If

        strSQL = "SELECT EmployeeID FROM Project WHERE EmployeeID = '" & Replace(strID, "'", "''") & "';"
        If gf_ExecuteQueryScalar(strSQL, Session("cnGlobal")) <> "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> alert('The Employee is currently assigned as Project Manager :It is recommended that you make this employee as Inactive instead of deleting the record.'); </script>")
            Return False
        End If

        ' Reached only when both lookups return an empty result.
        Return True

    End Function

    ''' <summary>
    ''' cmdPrint and lnkPrint both open the same VendorReport through gp_OpenReport with identical
    ''' arguments.
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        '------------------------------------------------------------------------------------------
        ' Procedure   : cmdPrint_Click
        ' DateTime    : 3/17/2005 17:14
        '------------------------------------------------------------------------------------------

        gp_OpenReport("VendorReport", Session, Page, True, False)

    End Sub

    Private Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        '------------------------------------------------------------------------------------------
        ' Procedure   : lnkPrint_Click
        ' DateTime    : 3/17/2005 17:14
        '------------------------------------------------------------------------------------------

        gp_OpenReport("VendorReport", Session, Page, True, False)
    End Sub

    ''' <summary>
    ''' btnPrint and LinkPrint both print the performance tab report instead of the general vendor
    ''' report.
    ''' </summary>
    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnPrint.Click
        '------------------------------------------------------------------------------------------
        ' Procedure   : btnPrint_Click
        '------------------------------------------------------------------------------------------

        fp_PrintPerformanceTabReport()

    End Sub

    Private Sub LinkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkPrint.Click
        '------------------------------------------------------------------------------------------
        ' Procedure   : LinkPrint_Click
        '------------------------------------------------------------------------------------------

        fp_PrintPerformanceTabReport()

    End Sub

    ''' <summary>
    ''' Renders the vendor account tab report for the ID in txtEmpID through gp_PrintReportNET. On
    ''' success it opens a popup onto the shared report viewer page, and if the call returns a
    ''' message it shows that message in an alert.
    ''' </summary>
    Private Sub fp_PrintPerformanceTabReport()
        '------------------------------------------------------------------------------------------
        ' Procedure   : fp_PrintPerformanceTabReport
        '------------------------------------------------------------------------------------------
        Dim rptFileName As String, intSelCriteria As Short, X() As String, y() As String, _
                  strSelFormulaLabel As String, strTaskID As String, strExpTaskID As String, _
                  strReportName As String = ""
        Dim strSQLQuery As String
        Dim MyWin, strWinName As String

        X = Nothing
        y = Nothing
        rptFileName = ""
        strTaskID = "{?PARAM"
        strExpTaskID = ""
        strSelFormulaLabel = ""
        intSelCriteria = 0

        ' The selection formula limits the report to the current ID, with single quotes doubled
        ' inside the quoted literal.
        strSelFormulaLabel = "({Employee.EmployeeID} = '" + Replace(txtEmpID.Text, "'", "''") + "')"

        Const strReportType = "PV"
        Dim strReportTitle As String = ""
        Dim blnPrintDialog As Boolean = True
        Dim strReportPath As String = ""
        Dim blnHTML As Boolean = False
        Dim strSubTitle1 As String = ""
        Dim blnIsSubReport As Boolean = False
        Dim blnCriteria As Boolean = False
        Dim blnIsCustomReport As Boolean = False
        Dim strCustomReportPath As String = ""
        Dim strSearchCriteria As String = ""
        Dim strOutReportName As String = ""

        Try
            ' The report file sits in an Employee subfolder under the session's reports path.
            rptFileName = Session("ReportsPath") & "\Employee" & "\" & "Vendor Account Tab.rpt"
            strReportName = Path.GetFileNameWithoutExtension(rptFileName)
            ' The window name is the file name without punctuation, because it is used as a
            ' window.open target name. Tracing it, "Vendor Account Tab" becomes
            ' "VendorAccountTab".
            strWinName = strReportName
            strWinName = Replace(strWinName, " ", "") 'Remove Spaces
            strWinName = Replace(strWinName, "(", "") 'Remove (
            strWinName = Replace(strWinName, ")", "") 'Remove )
            strWinName = Replace(strWinName, "-", "") 'Remove - 
            strWinName = Replace(strWinName, ",", "") 'Remove ,  
            strWinName = Replace(strWinName, "-", "") 'Remove -
            strWinName = Replace(strWinName, "&", "") 'Remove &
            strWinName = Replace(strWinName, "+", "") 'Remove +
            'Call CR to generate rpt in PrintJob Folder
            MyWin = gp_PrintReportNET(strReportType, rptFileName, strSelFormulaLabel, intSelCriteria, X, y, strReportTitle, _
                          blnPrintDialog, strReportPath, blnHTML, Nothing, strSubTitle1, blnIsSubReport, _
                          blnCriteria, strSearchCriteria, Nothing, strCustomReportPath, strOutReportName)


            ' The return value of gp_PrintReportNET picks one of three outcomes. Any other text is
            ' shown as an alert, "False" does nothing, and an empty string means the report is
            ' ready to view.
            If MyWin <> "" Then
                ' JavaScriptStringEncode escapes quotes and line breaks in the message, so the
                ' alert literal cannot be broken by the returned text.
                If MyWin <> "False" Then Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> alert('" & System.Web.HttpUtility.JavaScriptStringEncode(MyWin) & "' ); </script>")
            Else
                ' Opens the viewer under the cleaned window name, so printing the same report
                ' again reuses its window.
                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "MyWin", "<script language=Javascript> var RptWnd=window.open('../ReportCenter/Report_View.aspx','" & strWinName & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")
            End If
        Catch ex As Exception
            ' Any failure while building or printing is passed to the shared handler instead of
            ' escaping the click event.
            gp_ExceptionHandler(ex)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Both Help handlers only clear EmpMode. Because the mode is then no longer "Edit", a later
    ''' save takes the insert branch.
    ''' </summary>
    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdHelp.Click
        '------------------------------------------------------------------------------------------
        ' Procedure   : cmdHelp_Click
        ' DateTime    : 3/17/2005 17:13
        '------------------------------------------------------------------------------------------
        Session("EmpMode") = ""
    End Sub

    Private Sub lnkHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkHelp.Click
        '------------------------------------------------------------------------------------------
        ' Procedure   : lnkHelp_Click
        ' DateTime    : 3/17/2005 17:13
        '------------------------------------------------------------------------------------------
        Session("EmpMode") = ""
    End Sub

    ''' <summary>
    ''' Saves the form according to EmpMode. In "Edit" mode it updates through fp_GeneralUpdate, and
    ''' in any other mode it inserts through fp_SaveRecord. Afterwards it locks the ID box and sets
    ''' button availability from permissions.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click

        ' No save happens when hdnConfirmStatus holds "false" while hdnFSDirectMulti holds "true".
        ' Both values are strings written into hidden fields on the client.
        If hdnConfirmStatus.Value = "false" And hdnFSDirectMulti.Value = "true" Then
            Exit Sub
        Else
            ' The ID is copied into Session on both branches before the save routine runs.
            If Session("EmpMode") = "Edit" Then
                Session("txtEmpID") = txtEmpID.Text
                fp_GeneralUpdate()

                fp_HideShowControls()

                txtEmpID.Enabled = False
                txtEmpID.BackColor = System.Drawing.Color.LightGray

                cmdSave.Enabled = Session("AllowUpdate_Vendor")
                lnkSave.Enabled = Session("AllowUpdate_Vendor")

            Else
                ' Insert path. New is enabled again afterwards because cmdNew_Click disabled it.
                Session("txtEmpID") = txtEmpID.Text
                fp_SaveRecord()
                fp_HideShowControls()

                ' The ID box stays editable if it is still blank after the save, so an ID can be
                ' entered and the save retried.
                If txtEmpID.Text <> "" Then txtEmpID.Enabled = False

                cmdNew.Enabled = Session("AllowAddNew_Vendor")
                lnkNew.Enabled = Session("AllowAddNew_Vendor")

            End If
            ' The buffer-state hidden field is reset to "0" after either save path.
            txtBufferState.Value = "0"

        End If
    End Sub

    ''' <summary>
    ''' Runs after all postback event handlers, so the client wiring added here reflects the control
    ''' states those handlers left behind.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        ' The list popup receives flts=True or flts=False to match chkFilters. It is opened for
        ' txtMangr, and its URL is otherwise identical in both cases.
        If chkFilters.Checked = True Then
            imgList.Attributes.Add("OnClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtMangr&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")

        Else
            imgList.Attributes.Add("OnClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtMangr&flts=False','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        End If

        imgList.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgList.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

        ' Each keystroke in the manager box fetches matching items and marks hdnVenEditFocus as 2,
        ' which fp_CancelCP reads on the next postback. Turning browser autocomplete off stops the
        ' browser's own suggestions from covering the match list.
        txtMangr.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'VenManagerData',false);document.getElementById('hdnVenEditFocus').value=2;")

        txtMangr.Attributes.Add("autocomplete", "off")
        ' When the manager box loses focus, the lstMatch suggestion list is hidden.
        txtMangr.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEmpID')")

        ' The history link is given its popup script only when the user may read vendor history.
        ' Otherwise no onclick script is added to the link here.
        If Session("AllowToReadHistoryVendor") = True Then
            lnkProjHistory.Attributes.Add("onclick", "JavaScript:openVendorHistory('frmVendorHistory.aspx');return false;")
        End If

        ' Custom fields are rebuilt and rendered on every request, so they survive postbacks.
        objCustomUIVendor.CreateCustomList()
        objCustomUIVendor.RenderCustomFields("")

        ' Client scripts on the Tasks and Clone links are removed whenever their image buttons are
        ' disabled, so the links stay consistent with the buttons.
        If cmdTasks.Enabled = False Then
            lnkTasks.Attributes.Remove("onclick")
        End If
        If cmdClone.Enabled = False Then
            lnkClone.Attributes.Remove("onclick")
        End If

    End Sub


    ''' <summary>
    ''' Rebuilds the reminder recipient grid for the record named by the EmployeeID request
    ''' parameter. That record's ReminderFor text decides which employee and group rows are marked
    ''' as selected, and the count of selected rows is shown in txtRemindersFor.
    ''' </summary>
    Private Sub fp_BuildRemindersFor_DataTable()
        '------------------------------------------------------------------------------------------
        ' Procedure : fp_BuildRemindersFor_DataTable
        ' Purpose   : Binds the reminder recipients grid with the current selection.
        '------------------------------------------------------------------------------------------
        'Declare Parameters
        Dim dt As DataTable
        Dim cmdDetails As OleDbCommand
        Dim oleDRDetails As OleDbDataReader = Nothing
        Dim strSQL As String

        Try
            dt = New DataTable
            strSQL = ""
            ' Reads the stored ReminderFor text. If several rows come back, each one rebuilds
            ' strSQL, so the last row wins.
            strSQL = "SELECT ReminderFor FROM Employee WHERE EmployeeID='" & Replace(Request.Params("EmployeeID"), "'", "''") & "';"
            cmdDetails = New OleDbCommand(strSQL, Session("CnGlobal"))
            Try
                oleDRDetails = cmdDetails.ExecuteReader()
                ' If no row is read, strSQL is left as an empty string.
                While oleDRDetails.Read

                    ' The JET provider needs IIF and INSTR(text, search), while other providers
                    ' use CASE and CHARINDEX(search, text). Sel comes back as True/False in the
                    ' first case and as -1/0 in the second.
                    If UCase(Session("gs_DataProvider")) = "JET" Then

                        ' An employee row counts as selected when its ID, wrapped in the marker
                        ' character on both sides, appears in the ReminderFor text. The row query
                        ' covers active employees and those with no status, and labels each row
                        ' Employee or Vendor according to IsSub.
                        strSQL = ("(SELECT EmployeeID, EmpLName, EmpFName, EmpTitle,IIF(IsSub = 0,'Employee', 'Vendor') as EmpVen,IIF(INSTR('" & Replace(oleDRDetails.Item("ReminderFor").ToString(), "'", "''") & "','þ' +EmployeeID +'þ') > 0,True,False) AS Sel,0 AS IsGroup FROM Employee WHERE (Status = 'Active' OR Status Is NULL ) ORDER BY EmployeeID) ")

                        strSQL = strSQL & "UNION "
                        ' Group rows come only from vendor groups that are not inactive. Their IDs
                        ' are searched with a two-character prefix, so a group ID cannot be
                        ' mistaken for an employee ID. IsGroup 1 combined with ORDER BY IsGroup
                        ' lists every employee before any group.
                        strSQL = strSQL + ("(SELECT EGID,EGNAME,'','',null,IIF(INSTR('" & Replace(oleDRDetails.Item("ReminderFor").ToString(), "'", "''") & " ','þû' +EGID +'þ') > 0,True,False) AS Sel,1 AS IsGroup FROM EmployeeGroup WHERE (IsVendorGroup <> 0 AND IsInActive=0) ORDER BY EGID) ")

                        strSQL = strSQL & "ORDER BY IsGroup;"

                    Else

                        ' Same union as the JET branch, written in CASE/CHARINDEX form with the
                        ' search text as the first argument.
                        strSQL = ("(SELECT EmployeeID, EmpLName, EmpFName, EmpTitle,CASE IsSub WHEN 0 THEN 'Employee' ELSE 'Vendor' End as EmpVen, CASE WHEN CHARINDEX('þ' +EmployeeID +'þ','" & Replace(oleDRDetails.Item("ReminderFor").ToString(), "'", "''") & "') > 0 THEN -1 ELSE 0 END AS Sel,0 AS IsGroup FROM Employee WHERE (Status = 'Active' OR Status Is NULL )) ")
                        strSQL = strSQL & "UNION "
                        strSQL = strSQL + ("(SELECT EGID,EGNAME,'','',null,CASE WHEN CHARINDEX('þû' +EGID +'þ','" & Replace(oleDRDetails.Item("ReminderFor").ToString(), "'", "''") & "') > 0 THEN -1 ELSE 0 END AS Sel,1 AS IsGroup FROM EmployeeGroup WHERE (IsVendorGroup <> 0 AND IsInActive=0)) ")
                        strSQL = strSQL & "ORDER BY IsGroup;"

                    End If

                End While
            Catch ex As Exception
                ' The exception is rethrown so that the inner Finally closes the reader first, and
                ' then the outer Catch reports the error.
                Throw
            Finally
                If Not oleDRDetails Is Nothing Then oleDRDetails.Close()
            End Try
            ' Fetches the final union through the shared data-table helper, limited by the
            ' session's MaximumRecords setting.
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 1, 10, Session("MaximumRecords"), True)
            gridVendor.DataSource = dt
            ' The count drives the summary text, for example 3 marked rows produce "3 ", then the
            ' session's vendor label, then "/Groups(s) Selelcted". CountHiddenField is written
            ' only when the count is above zero.
            Dim liSelected As Integer = lf_CountSelected(dt)
            If (liSelected = 0) Then
                txtRemindersFor.Text = "Not Set"
            Else
                txtRemindersFor.Text = liSelected & " " & Session("VNDRCustonLabel") & "/Groups(s) Selelcted"
                CountHiddenField.Value = liSelected
            End If
            gridVendor.DataBind()
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Counts rows whose Sel flag converts to True. CBool treats -1 as True and 0 as False, so both
    ''' provider forms of Sel work.
    ''' </summary>
    Private Function lf_CountSelected(ByVal dt As DataTable) As Integer
        Dim intCount As Integer = 0
        For Each dr As DataRow In dt.Rows
            If CBool(dr("Sel")) Then intCount += 1
        Next
        Return intCount
    End Function

    ''' <summary>
    ''' Fills the recipient grid for a new record, with every row's SEL set to 0, so nothing starts
    ''' selected. Employee rows are listed before vendor groups.
    ''' </summary>
    Private Sub fp_FillReminderForDD()
        '------------------------------------------------------------------------------------------
        ' Procedure : fp_FillReminderForDD
        '------------------------------------------------------------------------------------------

        Dim strSQL As String = ""
        Dim odaEmp As OleDbDataAdapter = Nothing
        Dim dsEmp As New DataSet

        Try

            ' Under JET, all active employees and vendors are listed. The other provider
            ' additionally keeps only rows where IsSub is 0 or null.
            If UCase(Session("gs_DataProvider")) = "JET" Then

                strSQL = "SELECT EmployeeID,EmpLName,EmpFName, EmpTitle,IIF(IsSub = 0,'Employee', 'Vendor') as EmpVen,0 AS IsGroup,0 AS SEL FROM Employee WHERE (Status = 'Active' OR Status Is NULL )"
                strSQL = strSQL & "  UNION"
                strSQL = strSQL & "(SELECT EGID,EGNAME,'','',null,1 AS IsGroup,0 AS SEL FROM EmployeeGroup WHERE (IsVendorGroup <> 0 AND IsInActive=0))"
                strSQL = strSQL & " ORDER BY IsGroup;"
            Else
                strSQL = "SELECT EmployeeID,EmpLName,EmpFName,EmpTitle,CASE IsSub WHEN 0 THEN 'Employee' ELSE 'Vendor'  End as EmpVen,0 AS IsGroup,0 AS SEL FROM Employee WHERE (IsSub = 0  or IsSub Is NULL)  AND (Status = 'Active' OR Status Is NULL )"
                strSQL = strSQL & "  UNION"
                strSQL = strSQL & "(SELECT EGID,EGNAME,'','',null,1 AS IsGroup,0 AS SEL FROM EmployeeGroup WHERE (IsVendorGroup <> 0 AND IsInActive=0))"
                strSQL = strSQL & " ORDER BY IsGroup;"
            End If

            odaEmp = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
            ' The DataSet is created fresh in this routine, so the table is normally absent here
            ' and the Fill below creates it.
            If Not dsEmp.Tables("EmployeeMgr") Is Nothing Then
                dsEmp.Tables("EmployeeMgr").Rows.Clear()
            End If
            odaEmp.Fill(dsEmp, "EmployeeMgr")
            ' If the query returns no rows, the grid is left bound to whatever it showed before.
            If dsEmp.Tables("EmployeeMgr").Rows.Count > 0 Then
                gridVendor.DataSource = dsEmp.Tables("EmployeeMgr")
                gridVendor.DataBind()
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
            ' The adapter and the DataSet are disposed on both the success and the failure path.
            odaEmp.Dispose()
            dsEmp.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Puts zero into every vendor statistics box and label, using the "0" or "Currency" format, so
    ''' a new record shows empty totals.
    ''' </summary>
    Private Sub fp_SetDefaultCulture()
        txtTotalVendorProjects.Text = Format("0", "0")
        lblVBTime_Total.Text = Format("0", "Currency")
        lblVBExp_Total.Text = Format("0", "Currency")
        lblOtherTime_Total.Text = Format("0", "Currency")
        lblOtherExp_Total.Text = Format("0", "Currency")
        lblVBTime_Avg.Text = Format("0", "Currency")
        lblVBExp_Avg.Text = Format("0", "Currency")
        lblOtherTime_Avg.Text = Format("0", "Currency")
        lblOtherExp_Avg.Text = Format("0", "Currency")
        lblGrandTotal1.Text = Format("0", "Currency")
        lblGrandTotal2.Text = Format("0", "Currency")
        lblUnBilledAmt.Text = Format("0", "Currency")
        lblUnBilledAmt_Cost.Text = Format("0", "Currency")
        lblBilledAmt.Text = Format("0", "Currency")
        lblBilledCost.Text = Format("0", "Currency")
        lblProfit.Text = Format("0", "Currency")
        lblProfit_Percent.Text = Format("0", "Currency")
        ' The profit percentage ends up showing "NA" instead of a formatted zero.
        lblProfit_Percent.Text = "NA"
        lblTotalPO.Text = Format("0", "0")
    End Sub
End Class
