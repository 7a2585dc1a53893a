' Runs the vendor bill form's page load. It first stops any request whose stored session ID does
' not match the current one, or whose session lacks vendor bill permission, by writing a message
' and ending the response. On the first request only, it loads user security, lists, the grid,
' custom labels and date dropdowns. On every request it sets client attributes and print
' permission. It then handles a return from the filter page, a record requested by another page,
' or an attachment deletion signalled by a posted hidden field.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

#Region " Page Load "
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Response.End stops page processing here, so none of the later steps run for a mismatched
        ' session.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Session("MainSecurity_VendorBill") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        gp_AddGlobalClientVar(Page)
        If Not Page.IsPostBack Then
            fp_getUserSecurity_VB(Session("gs_UserID"))
            fp_GetTimeCardUserSecurity(Session("gs_UserID"))
            fp_GetExpenseLogUserSecurity(Session("gs_UserID"))
            fp_FillList()
            fp_FillActExpItems()
            fp_ClickNew()
            fp_fillGrid(String.Empty, 0)
            fp_SetCustomLabels()
            ' This call and the later CurrentVbID check can both reach fp_SetPreviousMode on the
            ' same first load.
            FP_VBillIcon_OnClickedFromOthers()
            gp_FillDateDropdowns(ddMonth, ddday, ddYear, True)
            gp_SetDDmonthDDdayLocation(ddMonth, ddday)
            gp_FillDateDropdowns(ddDuemonth, ddDueDay, ddDueYear, True)
            gp_SetDDmonthDDdayLocation(ddDuemonth, ddDueDay)
            fp_SetControlAttributes()
            gp_MessageAlert(7, Page, False)
            fp_fillPreviouTabVendorBillgrid(0)
            ' The flag starts at 0 on first load and survives postbacks in ViewState.
            ViewState("CheckPreviousTab_IsClickedFirstTime") = 0
        End If
        ' The click handler always returns false in the browser, so the user cannot toggle this
        ' checkbox.
        chkdServiceOrExp.Attributes.Add("onclick", "javascript:return false;")
        lnkPrint.Enabled = CBool(Session("giVB_AllowPrint"))
        cmdPrint.Enabled = CBool(Session("giVB_AllowPrint"))

        ' Any exception from the filter-return handling is caught and ignored, so the load
        ' continues.
        Try   ''' When page come from Filter.aspx( page )
            If Session("FromFilterPage") = True Then
                chkFilters_CheckedChanged(Nothing, Nothing)
                ' Clearing the flag makes the filter refresh run only once per return from the
                ' filter page.
                Session("FromFilterPage") = False
                If Session("Control_ID") <> "" Then
                    ' The stored control ID is put into a startup script that focuses that
                    ' element; the script's own try/catch ignores a missing element.
                    Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), "Alert Message", "<script language=Javascript>try{document.getElementById('" & Session("Control_ID") & "').focus();}catch(e){}</script>")
                    Session("Control_ID") = ""
                End If
            End If
        Catch ex As Exception
        End Try
        ' A pending record from another page takes precedence; the hid_f deletion check runs only
        ' when CurrentVbID is empty.
        If Session("CurrentVbID") <> "" Then  '' Go to perticular Record when Record come from Other Pages
            fp_SetPreviousMode()
        ElseIf (Request.Form("hid_f") <> Nothing) AndAlso (Request.Form("hid_f") = "1") Then
            ' Uses the bill number kept in ViewState under VBNumberDeletd.
            gp_DeleteAttachedFiles(ViewState("VBNumberDeletd"), "Vendor Bills", FileAttachmentEntryType.VendorBill)
        End If
    End Sub
#End Region

    Private Sub fp_SetControlAttributes()
        ' All three dropdowns of a date call the same check, passing the day, month and year
        ' control IDs in that order.
        ddday.Attributes.Add("onchange", "javascript:validateDates2('ddday','ddMonth','ddYear')")
        ddMonth.Attributes.Add("onchange", "javascript:validateDates2('ddday','ddMonth','ddYear')")
        ddYear.Attributes.Add("onchange", "javascript:validateDates2('ddday','ddMonth','ddYear')")

        ddDueDay.Attributes.Add("onchange", "javascript:validateDates2('ddDueDay','ddDuemonth','ddDueYear')")
        ddDuemonth.Attributes.Add("onchange", "javascript:validateDates2('ddDueDay','ddDuemonth','ddDueYear')")
        ddDueYear.Attributes.Add("onchange", "javascript:validateDates2('ddDueDay','ddDuemonth','ddDueYear')")
    End Sub

    Public Sub fp_SetCustomLabels()

        ' For example, a session label of "Supplier" gives "Supplier ID:", and an empty label
        ' falls back to "Vendor ID:".
        lblVendorID.Text = IIf(Session("VNDRCustonLabel") = "", "Vendor ID:", Session("VNDRCustonLabel") & " ID:")
        Lblproject.Text = IIf(Session("gs_Project_CusLabels_0") = "", "Project ID:", Session("gs_Project_CusLabels_0") & " ID:")
        gridVendorBills.Columns(3).HeaderText = IIf(Session("gs_Project_CusLabels_0") = "", "Project ID", Session("gs_Project_CusLabels_0") & " ID")
        ' Rebinding the grid applies the header text just set on column 3.
        gridVendorBills.DataBind()
        FilterAct.Text = "Filters (" & Session("Activity_CustomLabel") & ") /"
        FilterExp.Text = " (" & Session("EC_CustomLabel") & ")"
        cmdDelete.ToolTip = "Delete " & Session("VNDRCustonLabel") & " Bill"
        lnkDelete.ToolTip = "Delete " & Session("VNDRCustonLabel") & " Bill"
        lblTitle.Text = Session("PurchaseOrder_CustomLabel") & " Without Bill"
        Label3.Text = "Unbilled " & Session("TECustomLabel") & " and " & Session("ELCustomLabel")
        Me.Page.Title = Session("VNDRCustonLabel") & "Bill"
    End Sub

    Private Sub FP_VBillIcon_OnClickedFromOthers()
        ' Only the presence of the query value matters here; fp_SetPreviousMode receives nothing
        ' from it.
        If Not IsNothing(Request.QueryString("VendorBillIDFrmOtherScreen")) Then
            fp_SetPreviousMode()
        End If
    End Sub

End Class
