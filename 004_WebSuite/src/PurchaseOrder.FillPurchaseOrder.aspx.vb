' Loads an existing purchase order into the page's edit form and prepares the lookup data and
' control states around it, as one part of a partial page class. Clicking the view link calls
' ff_GetPreviousPONOs, which picks a PO number. fp_FillPurchaseOrder then reads that order's row
' into controls, view state and session. fp_FillPOAjaxDD and fp_FillProjectsForPoDetails build
' lookup tables and cache them in session for other page code to read. The ship-to combo index (0
' client, 1 client contact, 2 project, 3 custom address) decides both the ship-to label and which
' ID column fills the ship-to box. If loading fails, the page drops back to new-entry mode through
' the session OprsnMode value.
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI.Page
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Web

Partial Class PurchaseOrder_PurchaseOrder
    Inherits System.Web.UI.Page

#Region " Fill Combos  "


    ''' <summary>
    ''' Builds the project list query, either for all active projects or for one client's active
    ''' projects, runs it, and caches the result in session under cProjectTableAjaxForPoDetails. It
    ''' also rewires the list image so its popup gets the same filter flags. lsTemp and dt are not
    ''' declared in this method, so they hold state shared with the rest of the class.
    ''' </summary>
    Private Sub fp_FillProjectsForPoDetails(ByVal sClientID As String)
        Dim sFilters As String = String.Empty
        Dim substr As String

        ' An empty or blank client ID lists every active project. Any other value restricts the
        ' list to projects whose ClientID matches it.
        If sClientID.Trim = String.Empty Then
            ' SQL Server concatenates with + and needs coalesce so a null ProjectName does not
            ' null the whole ID. The other provider's syntax concatenates with & instead.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsTemp = "SELECT   ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
            Else
                lsTemp = "SELECT  ProjectID & "" |. "" & ProjectName  as ID "
            End If
            lsTemp = lsTemp & " FROM Project "

            ' The employee-control join runs only when all three conditions hold: the skip flag is
            ' off, security is on, and the user is not SUPERVISOR. It keeps only projects listed
            ' for this user with ControlType 1.
            If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                lsTemp = lsTemp & " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID"), "'", "''") & "') EC "
                lsTemp += " ON Project.ProjectID = EC.ControlID "
            End If

            lsTemp += " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') "

            Dim cnString As OleDbConnection = Session("cnGlobal")
            Dim lsProjTableName As String = "PROJ_FILTERS"
            ' The user's saved project filter comes back as a comma-separated list that may end in
            ' a comma. The trailing comma is removed so it fits inside IN(...). For example,
            ' "A,B," becomes "A,B".
            substr = gf_GetSettings(cnString, lsProjTableName, "", True, UCase(Session("gs_UserID")))
            If substr.EndsWith(",") Then substr = substr.Substring(0, substr.Length - 1)
            ' The saved filter applies only when the filter checkbox is ticked and the saved list
            ' is not empty. Otherwise every project that passes the earlier conditions is listed.
            If chkFilters.Checked = True Then
                If substr <> "" Then
                    lsTemp = lsTemp + "AND ProjectID IN(" + substr + ") "
                End If
            End If

            lsTemp += " ORDER BY ProjectID;"

            ' The popup URL carries flts=True or False to match the checkbox, so the popup list is
            ' built with the same filtering as the cached table.
            If chkFilters.Checked = True Then
                ImgListprojectForPoDet.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProjectIDajxForPoDet&flts=True&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddencDoPostBackProject').value=1;")
            Else
                ImgListprojectForPoDet.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProjectIDajxForPoDet&flts=False&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddencDoPostBackProject').value=1;")
            End If
        Else            'Only when a ClientID is sent, this block is used.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsTemp = "SELECT ProjectID + ' |. ' + coalesce(ProjectName,'') as ID "
            Else
                lsTemp = "SELECT ProjectID & "" |. "" & ProjectName as ID "
            End If
            lsTemp = lsTemp & " FROM Project "

            If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                lsTemp = lsTemp & " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID"), "'", "''") & "') EC "
                lsTemp += " ON Project.ProjectID = EC.ControlID "
            End If

            lsTemp = lsTemp & " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') and ClientID='" & Replace(sClientID, "'", "''") & "' "
            Dim cnString As OleDbConnection = Session("cnGlobal")
            Dim lsProjTableName As String = "PROJ_FILTERS"
            substr = gf_GetSettings(cnString, lsProjTableName, "", True, UCase(Session("gs_UserID")))
            If substr.EndsWith(",") Then substr = substr.Substring(0, substr.Length - 1)
            If chkFilters.Checked = True Then
                If substr <> "" Then
                    lsTemp = lsTemp + "AND ProjectID IN(" + substr + "); "
                End If
            End If

            If chkFilters.Checked = True Then
                ' Here the client ID is URL-encoded and then JavaScript-string-encoded before it
                ' is placed inside the quoted window.open call. CLPS=True is added so the popup
                ' lists only that client's projects.
                ImgListprojectForPoDet.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProjectIDajxForPoDet&flts=True&CLPS=True&ClntID=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(sClientID)) & " &SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddencDoPostBackProject').value=1;")
            Else
                ImgListprojectForPoDet.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProjectIDajxForPoDet&flts=False&CLPS=True&ClntID=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(sClientID)) & " &SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddencDoPostBackProject').value=1;")
            End If
        End If

        ' Any query failure leaves the session entry as Nothing rather than holding a stale table.
        ' The class-level dt is cleared in every case.
        Try
            ' On failure the session project table is cleared.
            dt = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), lsTemp, 1, 10, Session("MaximumRecords"), True)
            Session("cProjectTableAjaxForPoDetails") = dt
        Catch ex As Exception
            Session("cProjectTableAjaxForPoDetails") = Nothing
        Finally
            dt = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Changing the ship-to type makes any earlier ship-to ID, address and memo meaningless, so
    ''' they are cleared. The box is re-enabled before fp_ToggleShipToLabelText, which may disable
    ''' it again for a custom address.
    ''' </summary>
    Protected Sub cmbShipTo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbShipTo.SelectedIndexChanged
        txtShipAddress.Text = ""
        TxtMemmo.Text = ""
        txtShipToAjx.Text = ""
        txtShipToAjx.Enabled = True
        fp_ToggleShipToLabelText()
        ' This flag asks later page code to reapply the ship-to list attributes for the new type.
        Session("SetShipToAddrs_AjxAttribs") = True
        FP_SET_DETAILSPANEL()
    End Sub

    ''' <summary>
    ''' The label follows the combo index, using the session's custom labels for types 0 to 2. Index
    ''' 3 has no ID to look up, so the ID box is disabled and its list image is hidden.
    ''' </summary>
    Sub fp_ToggleShipToLabelText()
        ImgListShipToAddress.Visible = True
        If (cmbShipTo.SelectedIndex = 0) Then
            lblShipTo.Text = Session("Client_CustomLabel") & ":"
        ElseIf (cmbShipTo.SelectedIndex = 1) Then
            lblShipTo.Text = Session("ClientCon_CustomLabel") & ":"
        ElseIf (cmbShipTo.SelectedIndex = 2) Then
            lblShipTo.Text = Session("gs_Project_CusLabels_0") & ":"
        ElseIf (cmbShipTo.SelectedIndex = 3) Then
            lblShipTo.Text = "Custom Address"
            txtShipToAjx.Enabled = False
            ImgListShipToAddress.Visible = False
        End If
    End Sub

#End Region

#Region " Form Events "

    ''' <summary>
    ''' The link's text acts as a mode switch. "View Previous POs" loads an existing order. Any
    ''' other text returns the form to a blank new order.
    ''' </summary>
    Protected Sub LnkBtnView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkBtnViewPO.Click
        'To view the Purchase Orders In the grid

        If LnkBtnViewPO.Text = "View Previous POs" Then

            ' ff_GetPreviousPONOs returns False when there is no order to show or when loading
            ' throws. In that case the page falls back to new mode instead of showing a
            ' half-filled form.
            If Not ff_GetPreviousPONOs() Then
                TxtPONOAjx.Enabled = True
                TxtPONOAjx.Visible = True
                TxtBxAjxListPON.Visible = False

                Session("OprsnMode") = "new"
                fp_NewMode()
            Else
                fp_ToggleShipToLabelText()

                ' A loaded order starts in view mode: update and the active checkbox stay
                ' disabled, and cloning follows the add-new permission.
                Session("OprsnMode") = ""
                cmdUpdate.Enabled = False
                lnkUpdate.Enabled = False
                CmdClone.Enabled = Session("giPurchaseOrder_AllowAddNew")
                LnkClone.Enabled = Session("giPurchaseOrder_AllowAddNew")
                ChkIsActive.Enabled = False


                FP_SET_DETAILSPANEL()
            End If
        Else
            HideControls("Hide Grid")

            TxtPONOAjx.Enabled = True
            TxtPONOAjx.Visible = True
            TxtBxAjxListPON.Visible = False

            Session("OprsnMode") = "new"
            fp_NewMode()
            cmdCancel.Enabled = False
            lnkCancel.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Resets the form, fills the PO number list and loads one order. oPONumber, when given, is the
    ''' order to load. Otherwise the first row of a PO number query is used. It returns False when
    ''' the dropdown has no selected value or on any exception, including one rethrown by
    ''' fp_FillPurchaseOrder.
    ''' </summary>
    Function ff_GetPreviousPONOs(Optional ByVal oPONumber As String = "") As Boolean
        Try
            Me.ViewState("action") = ""
            TxtAjxVendor.Text = ""
            txtShipToAjx.Text = ""
            txtShipAddress.Text = ""
            TxtMemmo.Text = ""
            TxtPONOAjx.Text = ""

            GridPODetail.DataSource = ""
            GridPODetail.DataBind()
            fp_isAddNewMode("D")
            TxtPONOAjx.Visible = False
            TxtBxAjxListPON.Visible = True
            fp_FillPONoDD()
            If oPONumber <> "" Then
                TxtBxAjxListPON.Text = oPONumber
            Else
                ' An empty selected value after filling the dropdown is treated as "no orders
                ' exist", so the method returns before loading anything.
                If DDPONo.SelectedValue <> "" Then
                    TxtBxAjxListPON.Text = gf_ExecuteQueryScalar("select top 1 PONumber from PurchaseOrder ", Session("cnGlobal")).ToString
                Else
                    Return False
                End If
            End If
            fp_FillPurchaseOrder()
            fp_FillPOAjaxDD()
            ' Projects are limited to the order's client. For ship-to type 0 the ship-to box
            ' already holds the client ID. For type 1 it holds a contact ID, so the contact's
            ' client is looked up first. Other types leave the project cache unchanged.
            If cmbShipTo.SelectedIndex = 0 And txtShipToAjx.Text.Trim <> "" Then
                fp_FillProjectsForPoDetails(txtShipToAjx.Text.Trim)
            ElseIf cmbShipTo.SelectedIndex = 1 And txtShipToAjx.Text.Trim <> "" Then
                fp_FillProjectsForPoDetails(gf_ExecuteQueryScalar("select clientid from ClientContact where CliConID='" & Replace(txtShipToAjx.Text.Trim, "'", "''") & "'", Session("cnGlobal")))
            End If

            PanelEditPOdetail.Enabled = True
            HideControls("Hide Edit Panel")
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Caches a "PONumber |. VendorID" table in session under POIDTableAjax. It sets the entry to
    ''' Nothing if the query fails. This query uses + concatenation for every provider.
    ''' </summary>
    Sub fp_FillPOAjaxDD()
        Try
            Dim lssql1 As String
            Dim Dt1 As DataTable
            Try
                lssql1 = "SELECT PONumber + ' |. ' + VendorID as ID FROM PurchaseOrder order by PONumber "
                Dt1 = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), lssql1, 1, 50, Session("MaximumRecords"), True)
                Session("POIDTableAjax") = Dt1

            Catch ex As Exception
                Session("POIDTableAjax") = Nothing
                Exit Sub
            End Try
        Finally

        End Try

    End Sub

    Sub fp_ClearPurchaseOrder()
        '------------------------------------------------------------------------------------------------
        'Summary:This sub clears the textboxes and dropdownlist selectedindex.
        '------------------------------------------------------------------------------------------------

        TxtAjxVendor.Text = ""
        ' Index 0 is the client ship-to type, so clearing leaves the form in the client type.
        cmbShipTo.SelectedIndex = 0
        txtShipToAjx.Text = ""
        txtShipAddress.Text = ""

    End Sub

    ''' <summary>
    ''' Reads the order named in TxtBxAjxListPON into the form. The POID found from that number is
    ''' kept in session and view state for later operations on this order. Any exception empties the
    ''' detail grid and is rethrown to the caller.
    ''' </summary>
    Sub fp_FillPurchaseOrder()

        fp_ClearPurchaseOrder()
        Dim cmd As OleDbCommand
        Dim dr As OleDbDataReader = Nothing
        cmd = Nothing
        Dim lsSql As String = String.Empty
        Dim lsBody As String = String.Empty
        Dim dtPODate As DateTime
        Dim lsTemp As String = String.Empty
        Dim ls_PODate As String = String.Empty
        Dim strPOMemo As String = ""
        Try
            Session("POIDFromAjxList") = gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & Replace(TxtBxAjxListPON.Text, "'", "''") & "'", Session("cnGlobal")).ToString
            Me.ViewState("guidPOID") = Session("POIDFromAjxList")

            ' The default query uses the {guid {...}} literal form for the POID. For SQL Server it
            ' is replaced with a quoted string that includes braces.
            lsSql = "SELECT * FROM PurchaseOrder WHERE POID = {guid {" & Session("POIDFromAjxList") & "}};"
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsSql = "SELECT * FROM PurchaseOrder WHERE POID = '" & "{" & Session("POIDFromAjxList") & "}';"
            End If
            cmd = New OleDbCommand(lsSql, Session("cnGlobal"))

            dr = cmd.ExecuteReader()
            While dr.Read()
                TxtAjxVendor.Text = dr("VendorID")
                TxtAjxVendor.ReadOnly = True
                ' The stored ShipToType is used directly as the combo index, so it must be in the
                ' combo's range of 0 to 3.
                cmbShipTo.SelectedIndex = dr("ShipToType")

                txtShipAddress.Text = dr("ShipToAddress") & ""
                strPOMemo = dr("POMemo") & ""
                If strPOMemo <> "" Then
                    ' The memo is stored as RTF, and CRTF2Text turns it into plain text for the
                    ' textbox. An empty memo skips the conversion.
                    strPOMemo = CRTF2Text(strPOMemo)
                End If
                TxtMemmo.Text = strPOMemo

                ' A null date resets the three date combos to their placeholder items. Otherwise
                ' day and month are selected directly, and the year goes through
                ' gf_HandleMissingComboItem instead of being set with SelectedValue.
                If Not IsDBNull(dr("PODate")) Then
                    dtPODate = dr("PODate")
                    Session("ls_PODate") = dtPODate
                    cmbDay.SelectedValue = dtPODate.Day
                    cmbMonth.SelectedValue = dtPODate.Month
                    gf_HandleMissingComboItem(cmbYear, dtPODate.Year.ToString)
                Else
                    cmbDay.SelectedValue = "DD"
                    cmbMonth.SelectedValue = "MM"
                    cmbYear.SelectedValue = "YYYY"

                End If

                Me.ViewState("POClientManager") = ""
                ' The ship-to ID column is chosen by type: ClientID for 0, CliConID for 1,
                ' ProjectID for 2. For client ship-to, the client's EmployeeID is also kept as
                ' POClientManager.
                If cmbShipTo.SelectedIndex = 0 Then
                    txtShipToAjx.Text = dr("ClientID")
                    Me.ViewState("POClientManager") = gf_ExecuteQueryScalar("select EmployeeID from Client where ClientID='" & Replace(txtShipToAjx.Text, "'", "''") & "'", Session("cnGlobal")) & ""
                ElseIf cmbShipTo.SelectedIndex = 1 Then
                    txtShipToAjx.Text = dr("CliConID")
                ElseIf cmbShipTo.SelectedIndex = 2 Then
                    txtShipToAjx.Text = dr("ProjectID")
                ElseIf (cmbShipTo.SelectedIndex = 4) Then
                End If

                'code added to enable or disable activecheckbox based on the status.
                If Not IsDBNull(dr("IsInActive")) Then
                    ' A stored IsInActive of -1 leaves the box unchecked. Any other non-null value
                    ' checks it, and null leaves it unchecked.
                    ChkIsActive.Checked = IIf(dr("IsInActive") = -1, False, True)
                Else
                    ChkIsActive.Checked = False
                End If
                cmbPaymenterm.SelectedValue = IIf(IsDBNull(dr("TermID")), "", dr("TermID").ToString())

                Me.ViewState("ApprovalStatus") = dr("ApprovalStatus") & ""
                Me.ViewState("ApprovedBy") = dr("ApprovedBy")

                Me.ViewState("SubmittedBy") = dr("SubmittedBy") & ""


                Me.ViewState("pProjectID") = dr("ProjectID") & ""

                Me.ViewState("pClientID") = dr("ClientID") & ""

                Me.ViewState("ShipToAdres_ProjCliOrCliCon") = txtShipToAjx.Text
                Me.ViewState("POID") = Session("POIDFromAjxList")

                LblCreatedBy.Text = "Created By:- " & dr("CreatedBy") & ""

                'Code added to set proper permissions for the user
                cmdSubmit.Enabled = Session("giPurchaseOrder_AllowSubmit")
                lnkSubmit.Enabled = Session("giPurchaseOrder_AllowSubmit")

                cmdRI.Enabled = Session("giPurchaseOrder_AllowRI")
                LinkBtnRI.Enabled = Session("giPurchaseOrder_AllowRI")

                cmdSave.Enabled = Session("giPurchaseOrder_AllowAddNew")
                LnkSave.Enabled = Session("giPurchaseOrder_AllowAddNew")

                cmdDelete.Enabled = Session("giPurchaseOrder_AllowDelete")
                lnkDelete.Enabled = Session("giPurchaseOrder_AllowDelete")
                fp_BindSubmitImages(Me.ViewState("ApprovalStatus"))

                ' Status "2" without the edit-approved permission locks the form. Every other case
                ' restores the normal control state, so an order loaded earlier cannot leave the
                ' form locked.
                If Session("giPurchaseOrder_AllowEditApprovedPO") = False And Me.ViewState("ApprovalStatus") = "2" Then   'po approved then restricted edit
                    fp_AllowApprovedEdit(False)
                Else
                    fp_AllowApprovedEdit(True)  'Form controls state changed to original state
                End If
            End While
            ' These mode flags are set after the loop even when no row matched. Ship address, grid
            ' page 0 and file count are then refreshed for the POID in use.
            Session("POMODE") = "EDIT"
            Session("PODETAILMODE") = "NEW"

            fp_GetShipToAdressTOField()
            fp_BindGrid(0)
            fp_GetLinkFilesCount()

            dr.Close() : dr = Nothing
        Catch ex As Exception
            GridPODetail.DataSource = ""
            GridPODetail.DataBind()
            Throw
        Finally
            If Not dr Is Nothing Then
                dr.Close() : dr = Nothing
            End If
            cmd = Nothing
            lsSql = Nothing
            lsBody = Nothing
            lsTemp = Nothing
            ls_PODate = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Approval statuses "1" to "4" show a matching button image. For example, "3" maps to
    ''' ~/images/Buttons/3.png. Appending "" turns a Nothing status into an empty string, which
    ''' falls through to Case Else and hides the image.
    ''' </summary>
    Private Sub fp_BindSubmitImages(ByVal pApprovalStatus As String)
        Select Case pApprovalStatus & ""
            Case "1", "2", "3", "4"
                imgSubmit.ImageUrl = "~/images/Buttons/" & pApprovalStatus & ".png"
                imgSubmit.Visible = True
            Case Else
                imgSubmit.Visible = False
        End Select
    End Sub


#End Region

End Class
