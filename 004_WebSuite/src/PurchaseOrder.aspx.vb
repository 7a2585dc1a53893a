' Runs a purchase order web page. Each request checks the session and the read permission. On
' first load the page stores the user's purchase-order permissions in session flags, fills the
' dropdowns and the lookup lists, and enters new-PO mode. A PO number that arrives from vendor
' history, a submit or a receive-items step is handed over through the session key NewPOCloneID
' and loaded afterwards, and the page falls back to new mode if that load fails. fp_BindGrid finds
' the PO's ID from whichever PO number box is active, binds one page of detail rows with a
' computed Amount column, and shows their total.
#Region "   Namespaces "
Imports System
Imports System.Configuration.ConfigurationManager
Imports System.Data
Imports System.Data.DataTable
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Security.Cryptography
Imports System.Net.mail
Imports System.Math
Imports WebSuite.mdlGProc
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.SqlClient
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports System.Web.DataVisualization


#End Region

Partial Class PurchaseOrder_PurchaseOrder
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the detail rows read by fp_BindGrid; it is refilled on each bind and emptied once the
    ''' grid has bound.
    ''' </summary>
    Dim dtPoDet As DataTable
    Protected WithEvents cmdUpdate As System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdClose As System.Web.UI.WebControls.ImageButton
    Protected WithEvents LnlClose As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkUpdate As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblVendorID As System.Web.UI.WebControls.Label
    Protected WithEvents LinkBtnRI As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdRI As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrint As System.Web.UI.WebControls.ImageButton

    Protected WithEvents LnkClone As System.Web.UI.WebControls.LinkButton
    Protected WithEvents CmdClone As System.Web.UI.WebControls.ImageButton

    ''' <summary>
    ''' Untyped; holds the POID found by the last fp_BindGrid, which also copies it to
    ''' ViewState("guidPOID").
    ''' </summary>
    Private POGuidID

    Protected WithEvents lblTotAmt As System.Web.UI.WebControls.Label

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Session("ID") must match the current SessionID; on a mismatch the timeout message is
        ' written and Response.End stops the request.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If


        ' Checked on every request, postbacks included, although fp_getUserSecurity_PurchaseOrder
        ' only sets the flags on first load.
        If Session("MainSecurity_PurchaseOrder") = False Then      'CHECK USER ALLOW READ SECURITY
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        Session("SetShipToAddrs_AjxAttribs") = False
        gp_AddGlobalClientVar(Me.Page)

        If Not IsPostBack Then

            Dim PageTitleHtml As String
            PageTitleHtml = Session("PurchaseOrder_CustomLabel") & ""
            Page.Title = PageTitleHtml
            chkdServiceOrExp.Attributes.Add("onclick", "javascript:return false;")

            ' Must run before fp_FillActExpItems, which reads the giPO_SkipEmployeeControl flag
            ' set here.
            fp_getUserSecurity_PurchaseOrder(Session("gs_UserID"))
            gp_MessageAlert(8, Me.Page, False)  'AllowUpdate =8, AllowDelete= 9, AllowAdd = 11

            fp_fillCombos()
            fp_attribs()
            funFillTerms()
            fp_FillActExpItems()
            fp_FillAjaxControls()
            fp_FillPOAjaxDD()
            fp_FillProjectsForPoDetails("")
            fp_SetAjaxAttributes()
            gp_FillDateDropdowns(cmbMonth, cmbDay, cmbYear, False)
            gp_SetDDmonthDDdayLocation(cmbMonth, cmbDay)
            cmbDay.Attributes.Add("onchange", "javascript:validateDates2('cmbDay','cmbMonth','cmbYear')")
            cmbMonth.Attributes.Add("onchange", "javascript:validateDates2('cmbDay','cmbMonth','cmbYear')")
            cmbYear.Attributes.Add("onchange", "javascript:validateDates2('cmbDay','cmbMonth','cmbYear')")

            Session("sortfield_PODetail") = "ProjectID"
            Session("OprsnMode") = "new"
            fp_NewMode()   'Set Security ALSO

            TxtAjxVendor.Focus()
            fp_SetCustomLabels()

            'Check If Coming From VendorDetails
            If Request.QueryString("PONumberFrmVendorHistory") <> Nothing Then
                ' Three sources are checked in turn, so a later one overrides an earlier one. The
                ' two session keys are cleared so each is used only once.
                Session("NewPOCloneID") = Request.QueryString("PONumberFrmVendorHistory")
            End If
            'Check If Coming From Submit Button
            If Session("FrmSubmitShowtheSubmitedOne") <> Nothing Then
                Session("NewPOCloneID") = Session("FrmSubmitShowtheSubmitedOne")
                Session("FrmSubmitShowtheSubmitedOne") = Nothing
            End If
            'Check If Coming From Receive Items
            If Session("PrevPONO_AfterRecieveItems") <> Nothing Then
                Session("NewPOCloneID") = Session("PrevPONO_AfterRecieveItems")
                Session("PrevPONO_AfterRecieveItems") = Nothing
            End If

            fp_GetLinkFilesCount()
        End If
        ' Refreshed on every request, not just on first load.
        txtDecPlaces.Value = Session("No_Decimals")

        ' Runs on postbacks too. The key is cleared only after a successful load, so the PO is
        ' loaded once and later postbacks keep it.
        If Session("NewPOCloneID") <> "" Then
            ' When the PO cannot be loaded, the page switches to the editable PO number box and
            ' new mode. Exit Sub then skips the filter and attachment handling below.
            If ff_GetPreviousPONOs(Session("NewPOCloneID")) = False Then
                TxtPONOAjx.Enabled = True
                TxtPONOAjx.Visible = True
                TxtBxAjxListPON.Visible = False
                Session("OprsnMode") = "new"
                fp_NewMode()   'Set Security ALSO
                Exit Sub
            Else
                ' The loaded PO is shown read-only: OprsnMode is empty and Update is disabled.
                ' Clone is enabled only when the user may add new POs.
                fp_ToggleShipToLabelText()
                Session("OprsnMode") = ""
                cmdUpdate.Enabled = False
                lnkUpdate.Enabled = False
                CmdClone.Enabled = Session("giPurchaseOrder_AllowAddNew")
                LnkClone.Enabled = Session("giPurchaseOrder_AllowAddNew")
                Session("NewPOCloneID") = ""
            End If
        End If
        Try
            ' On return from the filter page, the filters are reapplied through the checkbox
            ' handler, and the control whose ID was saved in Session("Control_ID") gets focus.
            If Session("FromFilterPage") = True Then
                chkFilters_CheckedChanged(Nothing, Nothing)
                Session("FromFilterPage") = False
                If Session("Control_ID") <> "" Then
                    Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript>document.getElementById('" & Session("Control_ID") & "').focus();</script>")
                    Session("Control_ID") = ""
                End If
            End If
        Catch ex As Exception

        End Try


        ' The hidden field hid_f equal to "1" asks for the attachments of the PO number held in
        ' ViewState("PONumberDeletd") to be deleted.
        If Request.Form("hid_f") <> Nothing AndAlso Request.Form("hid_f") = "1" Then
            gp_DeleteAttachedFiles(ViewState("PONumberDeletd"), "Purchase Order", FileAttachmentEntryType.Purchase_Order)
        Else
            cmdRI.ToolTip = "Receive Items"
            LinkBtnRI.ToolTip = "Receive Items"
        End If

    End Sub

    ''' <summary>
    ''' Each label uses the session custom label when one is set, and falls back to the default text
    ''' when it is empty.
    ''' </summary>
    Sub fp_SetCustomLabels()

        'TO SET VENDORID LABEL
        lblVendorID.Text = IIf(Session("VNDRCustonLabel") = "", "Vendor ID:", Session("VNDRCustonLabel") & " ID:")
        'TO SET PROJECT ID LABEL
        lblProjID.Text = IIf(Session("gs_Project_CusLabels_0") = "", "Project ID:", Session("gs_Project_CusLabels_0") & " ID:")
        ' Column 4 shows the project ID; the grid is rebound so the new header text is rendered.
        GridPODetail.Columns(4).HeaderText = IIf(Session("gs_Project_CusLabels_0") = "", "Project ID:", Session("gs_Project_CusLabels_0") & " ID:")
        GridPODetail.DataBind()
        'To Toggle the ShipTo Labels on the Basis of the Project DD

        fp_ToggleShipToLabelText()
        FilterAct.Text = "Filters (" & Session("Activity_CustomLabel") & ")/"
        FilterExp.Text = "(" & Session("EC_CustomLabel") & ")"
    End Sub

    ''' <summary>
    ''' All permissions start as granted. Only when security is on and the user is not SUPERVISOR
    ''' are they narrowed from the permission string of settings group 44.
    ''' </summary>
    Private Function fp_getUserSecurity_PurchaseOrder(ByVal UID As String) As Boolean
        Dim i, Li_I As Int16
        Dim scurvstr As String
        Dim baDeptNamePerm(13) As Byte

        Session("giPurchaseOrder_AllowRead") = True
        Session("giPurchaseOrder_AllowUpdate") = True
        Session("giPurchaseOrder_AllowAddNew") = True
        Session("giPurchaseOrder_AllowDelete") = True
        Session("giPurchaseOrder_AllowPrint") = True
        Session("giPurchaseOrder_AllowRI") = True
        Session("giPurchaseOrder_AllowApprove") = True
        Session("giPurchaseOrder_AllowSubmit") = True
        Session("giPurchaseOrder_AllowEditApprovedPO") = True
        Session("giPO_SkipEmployeeControl") = True

        Me.ViewState("giPO_AllowViewHistory") = True

        Try
            For i = 0 To 12
                ' Assigning the string "1" to a Byte converts it to the number 1, so positions not
                ' overwritten later stay granted.
                baDeptNamePerm(i) = "1"
            Next

            'CHECK THE USER SECURITY WHETHER THEY HAVE PERMISSIONS TO EDIT OR READ ONLY
            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                scurvstr = gf_GetSecuritySettings(44, UID, Session("cnGlobal"), True, False) 'CHECK THE SECURITY FOR USER (USERID)

                '***** UPDATE AFTER BUILD_88 RELEASE *****
                scurvstr = scurvstr.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                ' A leading "|" means the string is also wrapped at the end, so the first and last
                ' characters are dropped: "|1|0|1|" becomes "1|0|1".
                If Left(scurvstr, 1) = "|" Then scurvstr = Mid(scurvstr, 2, scurvstr.Length - 2)

                ' Stepping by 2 reads single-character flags separated by "|": "1|0|1" gives
                ' positions 0, 1 and 2 the values 1, 0 and 1.
                For i = 0 To Len(Trim(scurvstr)) - 1 Step 2

                    Try
                        ' The position is reset to 1 first, so it stays granted if Substring
                        ' fails. An index past the array throws, and the empty Catch absorbs it.
                        baDeptNamePerm(Li_I) = "1"
                    Catch
                    End Try
                    Try
                        baDeptNamePerm(Li_I) = scurvstr.Substring(i, 1)
                    Catch
                    End Try
                    Li_I += 1
                Next
                'CHECK SECURITY WITH
                If baDeptNamePerm(0) = 0 Then Session("giPurchaseOrder_AllowRead") = False
                ' Without read permission the response ends here and nothing after it runs.
                If Session("giPurchaseOrder_AllowRead") = False Then

                    Me.MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessage)
                    Response.End()
                End If

                ' Flag positions: 1 update, 2 add, 3 delete, 4 print, 5 receive items, 7 approve,
                ' 8 edit approved PO, 11 submit, 12 view history.
                If baDeptNamePerm(1) = 0 Then Session("giPurchaseOrder_AllowUpdate") = False
                If baDeptNamePerm(2) = 0 Then Session("giPurchaseOrder_AllowAddNew") = False
                If baDeptNamePerm(3) = 0 Then Session("giPurchaseOrder_AllowDelete") = False
                If baDeptNamePerm(4) = 0 Then Session("giPurchaseOrder_AllowPrint") = False
                If baDeptNamePerm(5) = 0 Then Session("giPurchaseOrder_AllowRI") = False
                If baDeptNamePerm(7) = 0 Then Session("giPurchaseOrder_AllowApprove") = False
                If baDeptNamePerm(8) = 0 Then Session("giPurchaseOrder_AllowEditApprovedPO") = False
                If baDeptNamePerm(11) = 0 Then Session("giPurchaseOrder_AllowSubmit") = False
                ' With fewer than 5 paid users, employee control is always skipped. Otherwise flag
                ' 6 decides, and CBool(0) gives False, which applies the employee restrictions.
                If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then Session("giPO_SkipEmployeeControl") = True Else Session("giPO_SkipEmployeeControl") = CBool(baDeptNamePerm(6))

                If Session("giPurchaseOrder_AllowPrint") = False Then
                    cmdPrint.Enabled = False
                    lnkPrint.Enabled = False
                End If

                ' Stored in ViewState rather than session, so it applies only to this page
                ' instance.
                If baDeptNamePerm(12) = 0 Then Me.ViewState("giPO_AllowViewHistory") = False


            End If
        Catch ex As Exception

        End Try
    End Function


    ''' <summary>
    ''' PageNumber is the zero-based grid page to show; the default 0 shows the first page.
    ''' </summary>
    Sub fp_BindGrid(Optional ByVal PageNumber As Integer = 0)
        Dim totalRecords As Integer
        ' When LnkBtnViewPO reads "Create New PO", the page is showing an existing PO, so the list
        ' box text is used. Quotes are doubled so the number fits inside the SQL literal.
        POGuidID = gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & CStr(IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text)).Replace("'", "''") & "'", Session("cnGlobal"))
        ViewState("guidPOID") = POGuidID


        Dim ls_str As String
        ls_str = "SELECT PurchaseOrderDetail.* FROM (PurchaseOrderDetail) " &
                  "WHERE POID={guid {" & POGuidID & "}};"

        ' The SQL provider takes the GUID as a quoted string; the other form uses the {guid {...}}
        ' literal.
        If UCase(Session("gs_DataProvider")) = "SQL" Then ls_str = "SELECT PurchaseOrderDetail.* FROM PurchaseOrderDetail " &
                    "WHERE POID='{" & POGuidID & "}';"


        'PAGINATION CODE
        Try
            If PageNumber = 0 Then
                GridPODetail.CurrentPageIndex = 0
            Else
                GridPODetail.CurrentPageIndex = PageNumber
            End If
            GridPODetail.PageSize = 10

            totalRecords = gf_ExecuteQueryScalar("SELECT count(*) FROM PurchaseOrderDetail " &
                    "WHERE POID='{" & POGuidID & "}';", Session("cnGlobal"))

            ' VirtualItemCount gives the grid the full row count, so its pager shows all pages
            ' even though only 10 rows are fetched per page.
            If Not IsNothing(totalRecords) Or totalRecords < 1 Then
                GridPODetail.VirtualItemCount = totalRecords
            Else
                GridPODetail.VirtualItemCount = 1
            End If
            ' Fetches page PageNumber with 10 rows per page, matching PageSize.
            dtPoDet = gf_GetDataTable(Session("cnGlobal"), ls_str, PageNumber, 10, Session("MaximumRecords"), False)
            Dim strCalulation As String = "Units*Rate"
            ' An expression column computes Amount as Units*Rate, so 3 units at 12.5 give 37.5.
            ' The Add is wrapped in Try in case the column already exists.
            Dim dcFieldToAdd As New DataColumn("Amount", Type.GetType("System.Double"), strCalulation)
            Try
                dtPoDet.Columns.Add(dcFieldToAdd)
            Catch ex As Exception

            End Try
            ' The total is summed from the rows in dtPoDet and formatted as currency for the
            ' current culture.
            Session("TotAmtPO") = 0
            For i As Integer = 0 To dtPoDet.Rows.Count - 1
                Session("TotAmtPO") += dtPoDet.Rows(i).Item("Amount")
            Next
            lblTotAmt.Text = "Total Amount: " & Format(Session("TotAmtPO"), "C")
            Dim dvPODetails As DataView = dtPoDet.DefaultView

            If Session("sortfield_PODetail") <> "" Then
                ' The toggle value chooses ascending or descending order on the stored sort field.
                If toggle = True Then
                    dvPODetails.Sort = Session("sortfield_PODetail") & " ASC"
                Else
                    dvPODetails.Sort = Session("sortfield_PODetail") & " DESC"
                End If
            End If
            GridPODetail.SelectedIndex = -1
            GridPODetail.DataSource = dvPODetails
            GridPODetail.DataBind()
            ' Clearing happens after DataBind, when the grid already holds its items, so the rows
            ' are not kept between binds.
            dtPoDet.Clear()
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Builds a UNION of activities and expenses as one string column ID in the form "code |.
    ''' description |. Service or Expense |. cost", with a null cost shown as 0. For example,
    ''' activity A1 "Design" with no rate gives "A1 |. Design |. Service |. 0".
    ''' </summary>
    Private Sub fp_FillActExpItems()
        Dim ls_str, ActFilters, ExpFilters As String
        Dim dt As DataTable = New DataTable
        'Activity
        If UCase(Session("gs_DataProvider")) = "JET" Then
            ls_str = "SELECT Activity.ActivityID & ' |. ' & Activity.ActivityDescription & ' |. ' & 'Service'  & ' |. ' & iif(isnull(Activity.AC_CostRate),'0',Activity.AC_CostRate) as ID FROM Activity "
        Else
            ls_str = "SELECT Activity.ActivityID + ' |. ' + Activity.ActivityDescription + ' |. ' + 'Service' + ' |. ' + CONVERT(VARCHAR(40),ISNULL(Activity.AC_CostRate,0)) as ID FROM Activity  "
        End If
        ' Under employee control, only activities assigned to the user through EmployeeControl
        ' with ControlType 2 are listed. Rows with IsInActive = -1 are excluded either way.
        If (Session("giPO_SkipEmployeeControl") = False) And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            ls_str &= " INNER JOIN EmployeeControl ON Activity.ActivityID= EmployeeControl.ControlID "
            ls_str += " WHERE (EmployeeControl.EmployeeID='" & Replace(Session("gs_UserID") & "", "'", "''") & "') AND (EmployeeControl.ControlType=2) "
            ls_str &= "AND (Activity.IsInActive<>-1)"
        Else
            ls_str &= "WHERE (Activity.IsInActive<>-1) "
        End If
        ActFilters = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_FILTERS", "", True, UCase(Session("gs_UserID")))

        ' Filters are added only when the checkbox is checked and the setting is not empty. The
        ' setting text is inserted directly into the IN list, so it must already be a
        ' comma-separated list of quoted IDs.
        If chkFilters.Checked = True Then
            If ActFilters <> "" Then
                ls_str &= " AND Activity.ActivityID IN (" & ActFilters & ") "
            End If
        End If
        'Expense
        ls_str &= " UNION "
        If UCase(Session("gs_DataProvider")) = "JET" Then
            ls_str &= "SELECT Expense.ExpID & ' |. ' & Expense.ExpDescription & ' |. ' & 'Expense' & ' |. ' & iif(isnull(Expense.ExpCost),'0',Expense.ExpCost) AS ID  FROM Expense "
        Else
            ls_str &= "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + 'Expense' + ' |. ' + CONVERT(VARCHAR(40),ISNULL(Expense.ExpCost,0)) AS ID  FROM Expense "
        End If
        ' The same restriction as for activities, but expenses use ControlType 3.
        If (Session("giPO_SkipEmployeeControl") = False) And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            ls_str &= " INNER JOIN EmployeeControl ON Expense.ExpID= EmployeeControl.ControlID "
            ls_str += " WHERE (EmployeeControl.EmployeeID='" & Replace(Session("gs_UserID") & "", "'", "''") & "') AND (EmployeeControl.ControlType=3) "
            ls_str &= "AND  (Expense.IsInActive<>-1) "
        Else
            ls_str &= "WHERE (Expense.IsInActive<>-1)"
        End If

        ExpFilters = gf_GetSettings(Session("cnGlobal"), "EXPENSE_FILTERS", "", True, UCase(Session("gs_UserID")))

        If chkFilters.Checked = True Then
            If ExpFilters <> "" Then
                ls_str &= " AND Expense.ExpID IN (" & ExpFilters & ") "
            End If
        End If

        ' The combined list is cached in session; Page_Load fills it just before
        ' fp_FillAjaxControls runs.
        dt = gf_GetDataTable(Session("CnGlobal"), ls_str, 1, 50, 1000, True)
        Session("ActivityExpenseTableAjx") = dt
    End Sub

    ''' <summary>
    ''' Resets the page for a new PO. It clears the detail mode, enables editing through
    ''' fp_isAddNewMode("E"), shows the next PO number and hides the detail grid.
    ''' </summary>
    Sub fp_NewMode()
        ChkIsActive.Attributes.Remove("onclick")
        Session("PODETAILMODE") = ""
        fp_isAddNewMode("E")

        fp_ToggleShipToLabelText()
        ' ff_getLastPONum(False) supplies the PO number shown for the new PO.
        TxtPONOAjx.Text = ff_getLastPONum(False)
        FP_SET_DETAILSPANEL()
        fp_AllowApprovedEdit(True)
        ViewState("action") = ""

        HideControls("Hide Grid")
        LnlClose.Text = "Close"
        cmdClose.ImageUrl = "~/imagescss/icons_Small/cancel.png"

    End Sub

End Class
