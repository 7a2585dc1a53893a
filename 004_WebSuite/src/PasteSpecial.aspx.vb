' Runs a pop-up dialog that collects "paste special" options for time entries and hands them to
' the window that opened it. On first load it builds the lookup tables that the browser's
' type-ahead boxes read from Session, wires the client-side scripts, and sets the date-format
' hint. Picking a project from the list window sets HiddenField1 to 1, so focusing the project box
' posts back and the employee table is rebuilt for that project. OK packs the choices into one
' Chr(254)-delimited string in Session("pastespecial_okdetails"), then closes the dialog and asks
' the opener to refresh.
Imports System.Globalization
Imports WebSuite.AJAXEngine

Public Class Pastespecial
    Inherits System.Web.UI.Page

#Region " Page Load handler"

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '---page load handler
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' Reset on every request so that the project box's focus postback fires only once after
        ' each pick from the list window; the list button sets it back to 1.
        HiddenField1.Value = 0
        'if first call to PAGE
        If Not Page.IsPostBack Then

            fp_PasteSpecialGetEmployeeVendorTable()
            fp_SetControlAttributes()
            fp_FillDD()
            ' Gives client script the culture's short date pattern, lower-cased with a two-digit
            ' year; for example "M/d/yyyy" becomes "m/d/yy".
            currentDateString.Value = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
            fp_AttachJavaScriptAttributes()
            chkPasteDate.Focus()
        Else
            ' Only a postback raised by the project box's focus script rebuilds the employee
            ' table, since the employees offered depend on the current project.
            If Request.Form(postEventSourceID).Equals("txt_PasteProjID") Then
                fp_PasteSpecialGetEmployeeVendorTable()
            End If
        End If
    End Sub
#End Region

#Region " INITIALIZE CONTROLS "

    Private Sub fp_AttachJavaScriptAttributes()
        ' The two checkboxes are exclusive on the client: ticking one unticks the other and blanks
        ' the other's text box, so at most one of employee ID or employee group is pasted.
        chkPasteEmpID.Attributes.Add("OnClick", "javascript:if (document.getElementById('chkPasteEmpID').checked){document.getElementById('chkPasteEG').checked=false;document.getElementById('txt_PasteEG').value='';} ")
        chkPasteEG.Attributes.Add("OnClick", "javascript:if (document.getElementById('chkPasteEG').checked){document.getElementById('chkPasteEmpID').checked=false;document.getElementById('txt_PasteEmpID').value='';}")

        ' Both day-count boxes accept digits only.
        txtIncrDay.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtDecr.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        ' Increment and decrement are also exclusive; ticking one unticks the other and clears the
        ' other's day count.
        chkIncrTE.Attributes.Add("OnClick", "javascript:if (document.getElementById('chkIncrTE').checked){document.getElementById('chkDecr').checked=false;document.getElementById('txtDecr').value='';} ")
        chkDecr.Attributes.Add("OnClick", "javascript:if (document.getElementById('chkDecr').checked){document.getElementById('chkIncrTE').checked=false;document.getElementById('txtIncrDay').value='';}")

    End Sub

    Private Sub fp_PasteSpecialGetEmployeeVendorTable()
        Dim objEmployeeVendorDetailsAJAX As AJAXEngine.GetDataTables
        ' Clearing this first means the table is built with no current employee. The project
        ' box's change handler puts back an employee typed in the same postback.
        txt_PasteEmpID.Text = String.Empty

        ' Only a "JET" provider gets the Access dialect; every other value is treated as SQL.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            objEmployeeVendorDetailsAJAX = New AJAXEngine.GetDataTables(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            objEmployeeVendorDetailsAJAX = New AJAXEngine.GetDataTables(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), BQENUMS.BQWS_DataBaseType.SQL)
        End If

        objEmployeeVendorDetailsAJAX.CurrentEmployeeID = txt_PasteEmpID.Text
        objEmployeeVendorDetailsAJAX.CurrentProjectID = txt_PasteProjID.Text
        objEmployeeVendorDetailsAJAX.CurrentUserLoggedIn = Session("gs_UserID")
        objEmployeeVendorDetailsAJAX.EmpFilter = Session("gs_EmpFilter")
        objEmployeeVendorDetailsAJAX.FiltersONOFF = True

        ' With no configured limit the lookup returns at most 1000 rows.
        If Session("MaximumRecords") IsNot Nothing Then
            objEmployeeVendorDetailsAJAX.MaximumRecords = CInt(Session("MaximumRecords"))
        Else
            objEmployeeVendorDetailsAJAX.MaximumRecords = 1000
        End If

        objEmployeeVendorDetailsAJAX.ProjectControl = CBool(Session("UseProjectCtrl"))
        objEmployeeVendorDetailsAJAX.SkipEmployeeControl = Session("giTE_SkipEmployeeControl")
        objEmployeeVendorDetailsAJAX.GetAllEmployeeData = Session("giTERUDNUrTEs")
        objEmployeeVendorDetailsAJAX.EmployeeManagerSecurity = Session("gi_TEAllow_RUD_EmpMNGR")

        'fill the datatable
        Session("pastespecial_employeevendortableAJAX") = objEmployeeVendorDetailsAJAX.GetDataTable(BQENUMS.BQWS_TableName.EmpVen, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.TimeCardPage, "")

    End Sub

    Private Sub fp_SetControlAttributes()
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/paste_special.htm',false)")
        ' Any value containing '[' is wiped before lookup; each type-ahead box reads its match
        ' list from the Session key passed to GetItems.
        txt_PasteProjID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'TcSVProjectTableAJAX',true)")
        txt_PasteProjID.Attributes.Add("autocomplete", "off")
        txt_PasteProjID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txt_PasteProjID')")
        ' The incoming "flts" parameter is passed on unchanged as true or false to the list
        ' window; only a case-insensitive "true" selects the true branch.
        If Not (IsNothing(Request.Params("flts"))) AndAlso (Request.Params("flts").ToLower) = "true" Then
            ' The list URL carries the employee and project IDs currently typed, read in the
            ' browser when clicked, and afterwards sets HiddenField1 to 1 to arm the focus
            ' postback.
            img_PasteProjID.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=tc1&txtBx=2&ReqObj=0&EmpMNGR=" & (Session("gi_TEAllow_RUD_EmpMNGR")) & "&TERUDNUrTEs=" & (Session("giTERUDNUrTEs")) & "&cEID=' + document.getElementById('txt_PasteEmpID').value + '&CRul=True" & _
        "&cPID=' + document.getElementById('txt_PasteProjID').value + '&PC=" & (Session("UseProjectCtrl")) & "&reqtextbxName=txt_PasteProjID" & "&flts=true" & "&SkipEmployeeControl=" & (Session("giTE_SkipEmployeeControl")) & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0');document.getElementById('HiddenField1').value=1;")
        Else
            img_PasteProjID.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=tc1&txtBx=2&ReqObj=0&EmpMNGR=" & (Session("gi_TEAllow_RUD_EmpMNGR")) & "&TERUDNUrTEs=" & (Session("giTERUDNUrTEs")) & "&cEID=' + document.getElementById('txt_PasteEmpID').value + '&CRul=True" & _
        "&cPID=' + document.getElementById('txt_PasteProjID').value + '&PC=" & (Session("UseProjectCtrl")) & "&reqtextbxName=txt_PasteProjID" & "&flts=false" & "&SkipEmployeeControl=" & (Session("giTE_SkipEmployeeControl")) & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0');document.getElementById('HiddenField1').value=1;")
        End If
        ' Returning focus to the project box after a list pick triggers the server postback that
        ' Page_Load recognises by the source "txt_PasteProjID".
        txt_PasteProjID.Attributes.Add("onfocus", "javascript:if(document.getElementById('HiddenField1').value==1) __doPostBack('txt_PasteProjID','');")
        txt_PasteEmpID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'pastespecial_employeevendortableAJAX',true)")
        txt_PasteEmpID.Attributes.Add("autocomplete", "off")
        txt_PasteEmpID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch',' txt_PasteEmpID')")
        If Not (IsNothing(Request.Params("flts"))) AndAlso (Request.Params("flts").ToLower) = "true" Then
            ' Unlike the project button, this one does not set HiddenField1, so choosing an
            ' employee from the list causes no postback.
            img_PasteEmpID.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=tc1&txtBx=2&ReqObj=1&EmpMNGR=" & (Session("gi_TEAllow_RUD_EmpMNGR")) & "&TERUDNUrTEs=" & (Session("giTERUDNUrTEs")) & "&cEID=' + document.getElementById('txt_PasteEmpID').value + '&CRul=True" & _
            "&cPID=' + document.getElementById('txt_PasteProjID').value + '&PC=" & (Session("UseProjectCtrl")) & "&reqtextbxName=txt_PasteEmpID" & "&flts=true" & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0')")
        Else
            img_PasteEmpID.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=tc1&txtBx=2&ReqObj=1&EmpMNGR=" & (Session("gi_TEAllow_RUD_EmpMNGR")) & "&TERUDNUrTEs=" & (Session("giTERUDNUrTEs")) & "&cEID=' + document.getElementById('txt_PasteEmpID').value + '&CRul=True" & _
            "&cPID=' + document.getElementById('txt_PasteProjID').value + '&PC=" & (Session("UseProjectCtrl")) & "&reqtextbxName=txt_PasteEmpID" & "&flts=false" & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0')")
        End If
        txt_PasteEG.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'pastespecial_employeegroupajax',true)")
        txt_PasteEG.Attributes.Add("autocomplete", "off")
        txt_PasteEG.Attributes.Add("onblur", "javascript:hideListbox('lstMatch',' txt_PasteEmpID')")
        If Not (IsNothing(Request.Params("flts"))) AndAlso (Request.Params("flts").ToLower) = "true" Then
            ' The group list opens in its own window and is given focus; it likewise does not arm
            ' the project postback.
            img_PasteEG.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=6&ReqObj=0&reqtextbxName=txt_PasteEG" & "&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        Else
            img_PasteEG.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=6&ReqObj=0&reqtextbxName=txt_PasteEG" & "&flts=false','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        End If

        'labels for custom labels of employee & projectid
        chkPasteEmpID.Text = Session("gs_Employee_CusLabels_0") & " ID"
        chkPasteProjID.Text = Session("gs_Project_CusLabels_0") & " ID"
        chkPasteEG.Text = Session("gs_Employee_CusLabels_0") & " Group ID"

    End Sub

    Public Sub fp_FillDD()
        Dim dt As DataTable
        Dim sSql As String = ""

        ' Text concatenation differs by dialect: SQL Server uses + with COALESCE so a null name
        ' still yields "ID |. ", while the other branch uses Access's & operator.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            sSql = "SELECT  EGID AS ProjectID, EGID + ' |. ' + coalesce(EGName,'')  as ID "
        Else
            sSql = "SELECT EGID AS ProjectID, EGID & "" |. "" & EGName  as ID "
        End If

        ' Only active groups that are not vendor groups are offered.
        sSql = sSql & " FROM EmployeeGroup WHERE IsInActive = 0 AND IsVendorGroup=0;"

        dt = gf_GetDataTable(DirectCast(Session("CnGlobal"), System.Data.OleDb.OleDbConnection), sSql, 1, 10, CInt(Session("MaximumRecords")), True)
        ' Stored under the key used by the group box's GetItems call.
        Session("pastespecial_employeegroupajax") = dt

    End Sub
#End Region

#Region " CLOSE BUTTON CLICKED "
    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        '---close dialog
        fp_Close()
    End Sub

    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_Close()
    End Sub

    Private Sub fp_Close()
        ' The close script is emitted into the next page render, so the window closes in the
        ' browser after this postback returns.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Pastespecial), "Alert Message", "<script language=Javascript> window.close(); </script>")
    End Sub

#End Region

#Region " Paste Special (OK) clicked"
    ''' <summary>
    ''' Reads every option into a 16-field string in a fixed order: seven "True"/"False" flags
    ''' (date, project, employee, group, ignore duplicates, increment, decrement), then paste date,
    ''' project ID, employee ID, group ID, increment days, decrement days, project name, employee
    ''' bill rate and cost rate.
    ''' </summary>
    Private Sub fp_PasteSpecialDetails()
        Dim blnPasteDate As Boolean = False
        Dim blnPasteProjID As Boolean = False
        Dim blnPasteEmpID As Boolean = False
        Dim blnPasteEG As Boolean = False
        Dim blnIgnoreDupes As Boolean = False
        Dim blnIncrTE As Boolean = False
        Dim blnDecr As Boolean = False
        Dim strProjName As String
        Dim strEmpRate As String
        Dim strVenRate As String

        If chkPasteDate.Checked = True Then
            blnPasteDate = True
        End If
        If chkPasteProjID.Checked = True Then
            blnPasteProjID = True
        End If
        If chkPasteEmpID.Checked = True Then
            blnPasteEmpID = True
        End If
        If chkPasteEG.Checked = True Then
            blnPasteEG = True
        End If
        If chkIgnoreDupes.Checked = True Then
            blnIgnoreDupes = True
        End If
        If chkIncrTE.Checked = True Then
            blnIncrTE = True
        End If
        If chkDecr.Checked = True Then
            blnDecr = True
        End If

        ' Single quotes are doubled inside the literal, so an ID such as O'Brien is sent as
        ' O''Brien.
        strProjName = gf_ExecuteQueryScalar("select projectname from project where projectid='" + txt_PasteProjID.Text.Replace("'", "''") + "'", CType(Session("CnGlobal"), OleDb.OleDbConnection))

        ' Bill and cost rates come from the Employee row matching the typed ID.
        strEmpRate = gf_ExecuteQueryScalar("select EmpBillRate from Employee where EmployeeID='" + txt_PasteEmpID.Text.Replace("'", "''") + "'", CType(Session("CnGlobal"), OleDb.OleDbConnection))
        strVenRate = gf_ExecuteQueryScalar("select EmpCostRate from Employee where EmployeeID='" + txt_PasteEmpID.Text.Replace("'", "''") + "'", CType(Session("CnGlobal"), OleDb.OleDbConnection))

        ' Fields are joined with Chr(254), so any reader must split on that character and rely on
        ' this exact field order.
        Session("pastespecial_okdetails") = CStr(blnPasteDate) & "" & Chr(254) & "" & _
                                             CStr(blnPasteProjID) & "" & Chr(254) & "" & _
                                             CStr(blnPasteEmpID) & "" & Chr(254) & "" & _
                                             CStr(blnPasteEG) & "" & Chr(254) & "" & CStr(blnIgnoreDupes) & "" & Chr(254) & "" & _
                                             CStr(blnIncrTE) & "" & Chr(254) & "" & _
                                             CStr(blnDecr) & "" & Chr(254) & "" & CStr(txt_calPasteDate.Text) & "" & Chr(254) & "" & _
                                             CStr(txt_PasteProjID.Text) & "" & Chr(254) & "" & _
                                             CStr(txt_PasteEmpID.Text) & "" & Chr(254) & "" & _
                                             CStr(txt_PasteEG.Text) & "" & Chr(254) & "" & _
                                             CStr(txtIncrDay.Text) & "" & Chr(254) & "" & CStr(txtDecr.Text) & "" & Chr(254) & "" & CStr(strProjName) & "" & Chr(254) & "" & CStr(strEmpRate) & "" & Chr(254) & "" & CStr(strVenRate)

    End Sub

    'OK click handler
    Protected Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdOk.Click
        ' The details must be in Session before the script runs, because the opener's
        ' RefreshOpener is called once this response reaches the browser.
        fp_PasteSpecialDetails()
        ' If the opener has no RefreshOpener or is gone, the catch simply closes the window.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Pastespecial), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
    End Sub

    'OK click handler
    Protected Sub LnkOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkOk.Click
        ' Same behaviour as the image OK button, for the text link.
        fp_PasteSpecialDetails()
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Pastespecial), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
    End Sub
#End Region

#Region " Change handler for employee project "
    ''' <summary>
    ''' Keeps whatever employee ID is in the box when this handler starts, rebuilds the employee
    ''' table (which blanks the box), then puts that saved value back.
    ''' </summary>
    Private Sub txt_PasteProjID_TextChanged(sender As Object, e As EventArgs) Handles txt_PasteProjID.TextChanged
        Dim strEmpID As String = txt_PasteEmpID.Text
        fp_PasteSpecialGetEmployeeVendorTable()
        txt_PasteEmpID.Text = strEmpID
    End Sub
#End Region

End Class
