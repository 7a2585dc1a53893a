' Saves a purchase order header with its line items and drives the line-item grid on the purchase
' order page. Both save buttons call FP_SavePOWithDetails, which checks the closing date, PO
' number and required fields, then takes one of two paths. If Session("OprsnMode") is "new", it
' inserts a PurchaseOrder row and its first detail row. If Session("PODETAILMODE") is "NEW", it
' appends a detail row to the PO found by its number. Session and ViewState keys (OprsnMode,
' PODETAILMODE, POID, ls_PODate, ApprovalStatus and the giPurchaseOrder_* permission flags) carry
' state between postbacks and choose the branch. After a save, fp_PODetailsNewMode clears the
' line-item inputs and switches to detail mode, so the next save appends. The item-ID handler sets
' service or expense and fills the rate and amount, and the grid events format amounts and decide
' when delete is allowed.
Imports System
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.OleDb
Imports mdlGProc
Imports sqltype = System.Data.SqlDbType

Partial Public Class PurchaseOrder_PurchaseOrder
    Inherits System.Web.UI.Page

#Region "PO"

    ''' <summary>
    ''' Loads every POID/PONumber pair, ordered by number, into DDPONo: the PO number is the visible
    ''' text and POID is the value. If the query throws, the exception is caught and the dropdown
    ''' keeps its earlier items.
    ''' </summary>
    Public Sub fp_FillPONoDD()
        Dim cnGlobal As OleDbConnection
        Dim daGlobal As OleDbDataAdapter
        Dim dt As New DataTable
        Dim strSQL As String

        Try
            strSQL = "SELECT POID,PONumber FROM PurchaseOrder order by PONumber;"
            daGlobal = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))

            If Not dt Is Nothing Then dt.Rows.Clear()

            daGlobal.Fill(dt)
            With DDPONo
                .DataTextField = "PONumber"
                .DataValueField = "POID"
                ' Clearing DataSource first drops any earlier binding before the fresh table is
                ' bound.
                .DataSource = Nothing
                .DataSource = dt
                .DataBind()
                .Enabled = True
            End With
        Catch ex As Exception
        Finally
            daGlobal.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The image button and the link button share one save routine, and Cancel is enabled only when
    ''' it reports success.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        If FP_SavePOWithDetails() = True Then
            cmdCancel.Enabled = True
            lnkCancel.Enabled = True
        End If
    End Sub


    Protected Sub LnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkSave.Click
        If FP_SavePOWithDetails() = True Then
            cmdCancel.Enabled = True
            lnkCancel.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Returns False when a check fails on the header path. In detail mode it returns True even
    ''' when update permission is missing or required fields are blank. If OprsnMode is not "new"
    ''' and PODETAILMODE is not "NEW", no branch runs and the default False is returned.
    ''' </summary>
    Private Function FP_SavePOWithDetails() As Boolean
        Dim strSQL As String = String.Empty

        Dim dt As New DataTable
        Dim dtPODetail As New DataTable
        Dim POGuid As Guid
        Try
            If GridPODetail.Items.Count > 0 Then

                ' With grid rows present, the PO date already stored in Session("ls_PODate") is
                ' checked. With no rows, the date from the dropdowns is checked instead. Equal
                ' dates are rejected too: a closing date of 31 March blocks a PO dated 31 March.
                If Session("ls_PODate") <= Session("gs_ClosingDate") Then
                    Me.Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), _
                                               "Alert Message", "<script language=Javascript> alert('" & Session("PurchaseOrder_CustomLabel") & " date cannot be older than the closing date.'); </script>")
                    Return False
                End If
            Else  'For 'New' PO without Line Items
                If (GridPODetail.Items.Count = 0 And ff_PODate() <= Session("gs_ClosingDate")) Then
                    Me.Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), _
                                               "Alert Message", "<script language=Javascript> alert('" & Session("PurchaseOrder_CustomLabel") & " date cannot be older than the closing date.'); </script>")
                    Return False
                End If
            End If

            'Check for blank PO Number
            If Trim(IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text)) = "" Then
                ' The PO number is read from TxtBxAjxListPON when LnkBtnViewPO's caption is
                ' "Create New PO", otherwise from TxtPONOAjx. The same rule is reused for the
                ' event log and the detail-mode POID lookup.
                Me.Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), _
                                           "Alert Message", "<script language=Javascript> alert('" & "PONumber cannot be left blank.'); </script>")
                ' Focus goes to whichever PO number box is currently shown.
                If TxtBxAjxListPON.Visible = True Then
                    TxtBxAjxListPON.Focus()
                Else
                    TxtPONOAjx.Focus()
                End If
                Return False
            End If

            ' Header required fields are checked only outside detail mode. Ship-to type 3 passes
            ' the literal "Skip It" so that the ship-to box is not required.
            If Session("PODETAILMODE") <> "NEW" Then
                'check is all required fields are filled
                If Me.cmbShipTo.SelectedIndex = 3 Then
                    If ff_RequiredFieldsExists(Me.TxtAjxVendor.Text, "Skip It", Me.txtProjectIDajxForPoDet.Text, Me.txtItemIDajxForPoDet.Text) = False Then
                        Return False
                    End If
                Else
                    If ff_RequiredFieldsExists(Me.TxtAjxVendor.Text, Me.txtShipToAjx.Text, Me.txtProjectIDajxForPoDet.Text, Me.txtItemIDajxForPoDet.Text) = False Then
                        Return False
                    End If
                End If
            End If

            If Session("OprsnMode") = "new" Then
                'Check If Duplicate PONumber
                If ff_CheckDuplicatePONumber(TxtPONOAjx.Text.Trim) = True Then
                    ' ff_CheckDuplicatePONumber has already registered the duplicate alert, so
                    ' here only the box is cleared for a new number.
                    TxtPONOAjx.Text = ""
                    TxtPONOAjx.Focus()
                    Return False
                Else
                    ' The condition 1 = 2 returns no rows but still gives the table's column
                    ' schema, which the command builder needs to generate the INSERT.
                    strSQL = "SELECT * FROM PurchaseOrder WHERE 1 = 2 ;"
                    Dim da As New System.Data.OleDb.OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                    Dim cb As System.Data.OleDb.OleDbCommandBuilder
                    Dim dr As DataRow

                    ' Attaching the builder to the adapter lets da.Update turn the row added below
                    ' into an INSERT statement.
                    cb = New System.Data.OleDb.OleDbCommandBuilder(da)
                    ' The same new Guid goes into the header row and Session("POID"), so the first
                    ' line item saved below links to this header.
                    POGuid = Guid.NewGuid
                    da.Fill(dt)

                    dr = dt.NewRow
                    dr("POID") = POGuid
                    Session("POID") = POGuid
                    ' Apostrophes are stripped from the stored number, while the duplicate check
                    ' above used the text as typed.
                    dr("PONumber") = TxtPONOAjx.Text.Replace("'", "")
                    dr("PODate") = ff_PODate()
                    ' Keeping the saved date in Session means later line-item saves check this
                    ' date against the closing date.
                    Session("ls_PODate") = dr("PODate")
                    dr("VendorID") = Me.TxtAjxVendor.Text
                    ViewState("POClientManager") = ""


                    ' The ship-to index decides which column gets the ship-to text: 0 sets
                    ' ClientID and records the client's EmployeeID, 1 sets CliConID, 2 sets
                    ' ProjectID, and 3 sets none of the three.
                    If Me.cmbShipTo.SelectedIndex = 0 Then
                        dr("ClientID") = Me.txtShipToAjx.Text
                        ' Appending "" turns a Nothing result from the scalar query into an empty
                        ' string.
                        ViewState("POClientManager") = gf_ExecuteQueryScalar("select EmployeeID from Client where ClientID='" & Me.txtShipToAjx.Text.Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection)) & ""
                        dr("ProjectID") = ""
                        dr("CliConID") = ""
                        ViewState("pClientID") = txtShipToAjx.Text
                    End If

                    If Me.cmbShipTo.SelectedIndex = 1 Then
                        dr("ClientID") = ""
                        dr("ProjectID") = ""
                        dr("CliConID") = txtShipToAjx.Text
                    End If

                    If Me.cmbShipTo.SelectedIndex = 2 Then
                        dr("ClientID") = ""
                        dr("ProjectID") = txtShipToAjx.Text
                        dr("CliConID") = ""
                        ViewState("pProjectID") = txtShipToAjx.Text
                    End If

                    If Me.cmbShipTo.SelectedIndex = 3 Then
                    End If

                    ' The dropdown index itself is stored as ShipToType, so reordering the
                    ' dropdown items would change the meaning of stored rows.
                    dr("ShipToType") = cmbShipTo.SelectedIndex
                    dr("ShipToAddress") = gf_CleanString(txtShipAddress.Text)
                    dr("POMemo") = gf_CleanString(TxtMemmo.Text.Trim)
                    ' TermID is assigned only when a payment term is chosen, otherwise the column
                    ' keeps the value the new row was created with.
                    If cmbPaymenterm.SelectedValue.ToString() <> "" Then
                        dr("TermID") = cmbPaymenterm.SelectedValue.ToString()
                    End If

                    ' A checked ChkIsActive stores 0 and an unchecked one stores -1, VB's True, in
                    ' the inverted IsInActive column.
                    dr("IsInActive") = IIf(ChkIsActive.Checked = True, 0, -1)

                    dr("CreatedBy") = Session("gs_UserID")
                    ' CreatedOn keeps server local time, while LastUpdated is converted to UTC.
                    dr("CreatedOn") = Now()
                    dr("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())

                    dt.Rows.Add(dr)
                    da.Update(dt)

                    ' When the user keeps the suggested number, the PO_LASTPONUM setting is
                    ' advanced. The comparison ignores braces, but the setting is written with
                    ' ViewState("PONumFull") as is: "{PO-7}" matches a typed "PO-7".
                    If Me.TxtPONOAjx.Text.Trim = Me.ViewState("PONumFull").ToString.Replace("{", "").Replace("}", "") Then
                        gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "PO_LASTPONUM", ViewState("PONumFull"))
                    End If

                    fp_GetShipToAdressTOField()

                    'Save this PO data in viewstate
                    ViewState("ApprovalStatus") = "0" 'Nothing
                    ' The approval state is reset for the new PO. ItemDataBound later compares
                    ' ApprovalStatus with "2" to lock deletes.
                    ViewState("ApprovedBy") = ""
                    ViewState("SubmittedBy") = ""
                    ViewState("ShipToAdres_ProjCliOrCliCon") = txtShipToAjx.Text
                    ViewState("POID") = POGuid.ToString

                    ' The Submit, RI and Delete buttons follow the session permission flags once
                    ' the PO exists.
                    cmdSubmit.Enabled = Session("giPurchaseOrder_AllowSubmit")
                    lnkSubmit.Enabled = Session("giPurchaseOrder_AllowSubmit")
                    cmdRI.Enabled = Session("giPurchaseOrder_AllowRI")
                    LinkBtnRI.Enabled = Session("giPurchaseOrder_AllowRI")

                    cmdDelete.Enabled = Session("giPurchaseOrder_AllowDelete")
                    lnkDelete.Enabled = Session("giPurchaseOrder_AllowDelete")

                    ' Clearing OprsnMode, together with fp_PODetailsNewMode below setting
                    ' PODETAILMODE to "NEW", sends the next save down the detail-only branch.
                    Session("OprsnMode") = ""

                    ' The line item is saved only after da.Update has inserted the header carrying
                    ' this POID.
                    Call SavePODeatils(Session("POID"))  'save Line Items

                    'refresh the grid with PO details
                    Call fp_BindGrid(0)
                    ' This call resets the line-item inputs and enters detail mode after the grid
                    ' has been refreshed.
                    Call fp_PODetailsNewMode()
                    Session("POIDFromAjxList") = ""
                    ' The log entry records the PO number using the same caption-based choice of
                    ' textbox.
                    WriteToEventLogFile(Session("gs_UserID").ToString, "Purchase Order", "New", IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text))

                    HideControls("Hide Edit Panel")

                    Return True
                End If
            ElseIf Session("PODETAILMODE") = "NEW" Then
                'check for auth
                If Session("giPurchaseOrder_AllowUpdate") = False Then

                    ' Without update permission, saving is disabled and detail mode is left. The
                    ' True result still enables Cancel for the caller.
                    Me.Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), _
                                                "Alert Message", "<script language=Javascript> alert('" & "You do not have the permission to Update Current " & Session("PurchaseOrder_CustomLabel") & "'); </script>")
                    Me.cmdSave.Enabled = False
                    Me.LnkSave.Enabled = False
                    Session("PODETAILMODE") = ""
                    Call fp_PODetailsNewMode()
                    HideControls("Hide Edit Panel")
                    Return True
                End If

                'check is all required fields are filled
                If Me.cmbShipTo.SelectedIndex = 3 Then
                    ' In detail mode a missing field returns True, unlike the header path, so
                    ' Cancel is still enabled after the alert.
                    If ff_RequiredFieldsExists(Me.TxtAjxVendor.Text, "Skip It", Me.txtProjectIDajxForPoDet.Text, Me.txtItemIDajxForPoDet.Text) = False Then
                        Return True
                    End If
                Else
                    If ff_RequiredFieldsExists(Me.TxtAjxVendor.Text, Me.txtShipToAjx.Text, Me.txtProjectIDajxForPoDet.Text, Me.txtItemIDajxForPoDet.Text) = False Then
                        Return True
                    End If
                End If

                ' The default keeps Session("POID") non-null, although the detail save below looks
                ' up the POID by PO number instead.
                If IsNothing(Session("POID")) Then
                    Session("POID") = ""
                End If
                ' Doubling apostrophes keeps the PO number valid inside the quoted SQL literal
                ' used to find its POID.
                Call SavePODeatils(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & CStr(IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text)).Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDb.OleDbConnection)))  'save Line Items
                'refresh the grid with PO details
                Session("PODETAILMODE") = ""
                ' Detail mode is cleared before rebinding, and fp_PODetailsNewMode then sets it to
                ' "NEW" again for the next line item.
                Call fp_BindGrid(0)
                Call fp_PODetailsNewMode()

                HideControls("Hide Edit Panel")
                Return True
            End If
        Catch ex As Exception

        End Try

    End Function
    Private Function ff_CheckDuplicatePONumber(ByVal NewPONumber As String) As Boolean
        Dim cnGlobal As OleDbConnection = CType(Session("cnGlobal"), OleDbConnection)
        Dim cmdGlobal As OleDbCommand = New OleDbCommand("SELECT Count(*) FROM PurchaseOrder WHERE PONumber=?", cnGlobal)
        cmdGlobal.Parameters.AddWithValue("@PONumber", Trim(NewPONumber))
        Try
            If cmdGlobal.ExecuteScalar > 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> alert('Duplicate Purchase Order Number!.' ); </script>")
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
        Finally
            cmdGlobal.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Any dropdown still showing its placeholder ("MM", "DD", "YYYY") or an empty text makes the
    ''' whole date today. The chosen day, month and year are also left in
    ''' Session("PODateDay"/"PODateMonth"/"PODateYear") as a side effect.
    ''' </summary>
    Public Function ff_PODate() As Date
        Dim dtPOdate As DateTime
        'sets up the POdate depending on the value selected
        If cmbMonth.SelectedItem.Text = "MM" Or cmbDay.SelectedItem.Text = "DD" Or cmbYear.SelectedItem.Text = "YYYY" _
             Or cmbMonth.SelectedItem.Text = "" Or cmbDay.SelectedItem.Text = "" Or cmbYear.SelectedItem.Text = "" Then
            'sets up default to the current date
            Session("PODateDay") = Today.Day
            Session("PODateMonth") = Today.Month
            Session("PODateYear") = Today.Year
        Else
            'sets up date based on user input
            Session("PODateDay") = cmbDay.SelectedValue
            Session("PODateMonth") = cmbMonth.SelectedValue
            Session("PODateYear") = cmbYear.SelectedValue
        End If
        ' The date is assembled through gf_ConvertDateToString and then converted back with CType,
        ' so the result depends on the string that helper produces.
        dtPOdate = CType(gf_ConvertDateToString(Session("PODateDay"), Session("PODateMonth"), Session("PODateYear")), Date)
        ff_PODate = dtPOdate
    End Function
    ''' <summary>
    ''' All four values must be non-blank after trimming. The alert lists every required label, and
    ''' focus goes to the first blank one in the order vendor, ship-to, project, item.
    ''' </summary>
    Private Function ff_RequiredFieldsExists(Optional ByVal Fld1 As String = "", Optional ByVal Fld2 As String = "", Optional ByVal Fld3 As String = "", Optional ByVal Fld4 As String = "") As Boolean
        Dim FldName As String = ""
        Dim ProjLable As String = ""
        If Trim(Fld1) = "" Or Trim(Fld2) = "" Or Trim(Fld3) = "" Or Trim(Fld4) = "" Then
            ' Appending "" lets a missing session label fall back to the built-in name instead of
            ' failing the comparison.
            If Session("VNDRCustonLabel") & "" <> "" Then
                FldName = Session("VNDRCustonLabel")
            Else
                FldName = "Vendor ID"
            End If
            If Session("gs_Project_CusLabels_0") & "" <> "" Then
                ProjLable = Session("gs_Project_CusLabels_0")
            Else
                ProjLable = "Project ID"
            End If
            ' Colons are removed from the ship-to label so that it reads as a plain field name in
            ' the alert.
            Me.Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> alert('" & FldName & " , " & Me.lblShipTo.Text.Trim.Replace(":", "") & " ," & ProjLable & " and ItemID" & " are required fields and cannot be left blank.'); </script>")
            If Trim(Fld1) = "" Then
                Me.TxtAjxVendor.Focus()
            ElseIf Trim(Fld2) = "" Then
                Me.txtShipToAjx.Focus()
            ElseIf Trim(Fld3) = "" Then
                Me.txtProjectIDajxForPoDet.Focus()
            ElseIf Trim(Fld4) = "" Then
                Me.txtItemIDajxForPoDet.Focus()
            End If
            ff_RequiredFieldsExists = False
        Else
            ff_RequiredFieldsExists = True
        End If
    End Function
    ''' <summary>
    ''' Inserts one PurchaseOrderDetail row from the line-item inputs under the POID given by the
    ''' caller. The schema comes from the same empty-query pattern used for the header. ClientID is
    ''' looked up from the chosen project. Non-numeric units or rate text makes CDbl throw, and the
    ''' caller's Try then ends the save.
    ''' </summary>
    Public Sub SavePODeatils(ByVal POID As Object)
        Dim cmbPoDetails As System.Data.OleDb.OleDbCommandBuilder
        Dim daPODetails As New System.Data.OleDb.OleDbDataAdapter("select * from PurchaseOrderDetail where 1=2", CType(Session("cnGlobal"), OleDb.OleDbConnection))
        Dim drPODetail As DataRow
        Dim dtPODetail As New DataTable
        Dim DetailGuid As New Guid

        cmbPoDetails = New OleDb.OleDbCommandBuilder(daPODetails)
        daPODetails.Fill(dtPODetail)
        drPODetail = dtPODetail.NewRow


        DetailGuid = Guid.NewGuid
        drPODetail("POID") = POID
        drPODetail("PODetailID") = DetailGuid
        drPODetail("ItemID") = Me.txtItemIDajxForPoDet.Text
        ' ItemType is 1 for a service line and 0 for an expense, taken from the checkbox that
        ' txtItemIDajxForPoDet_TextChanged sets.
        drPODetail("ItemType") = IIf(chkdServiceOrExp.Checked = True, 1, 0)
        drPODetail("Description") = Me.TxtDescription.Text.Trim
        drPODetail("ProjectID") = txtProjectIDajxForPoDet.Text
        drPODetail("ClientID") = gf_ExecuteQueryScalar("select clientid from Project where projectid='" & txtProjectIDajxForPoDet.Text.Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDb.OleDbConnection))
        drPODetail("Units") = CDbl(txtUnits.Text)
        drPODetail("Rate") = CDbl(txtRate.Text)
        drPODetail("PODMemo") = gf_CleanString(TxtLineItemMemo.Text.Trim)
        ' Here both timestamps are stored in UTC, unlike the header's CreatedOn.
        drPODetail("CreatedOn") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
        drPODetail("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
        dtPODetail.Rows.Add(drPODetail)
        daPODetails.Update(dtPODetail)
    End Sub
    ''' <summary>
    ''' Puts the page in line-item entry mode with defaults of 1 unit, rate 0 and amount 0. It locks
    ''' the PO number and active flag, which are header fields already saved, and ties Clone to the
    ''' add-new permission.
    ''' </summary>
    Public Sub fp_PODetailsNewMode()
        Me.Session("PODETAILMODE") = "NEW"
        Me.txtProjectIDajxForPoDet.Text = ""
        Me.txtRate.Text = "0"
        Me.txtUnits.Text = "1"
        Me.txtItemIDajxForPoDet.Text = ""
        Me.TxtDescription.Text = ""
        Me.txtAmount.Text = "0"
        Me.TxtLineItemMemo.Text = ""
        Me.chkdServiceOrExp.Checked = False
        Me.txtProjectIDajxForPoDet.Focus()
        Me.TxtPONOAjx.Enabled = False

        ChkIsActive.Enabled = False

        Me.CmdClone.Enabled = Session("giPurchaseOrder_AllowAddNew")
        LnkClone.Enabled = Session("giPurchaseOrder_AllowAddNew")

    End Sub
    Protected Sub txtItemIDajxForPoDet_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtItemIDajxForPoDet.TextChanged
        ' An activity makes the line a service (its rates, ItemType 1) and an expense code an expense, as the vendor bill's
        ' fp_ExpenseOrService tells them apart (a code in both is an expense).
        Using cmd As New OleDbCommand("SELECT COUNT(*) FROM Activity WHERE ActivityID = ? AND ActivityID NOT IN (SELECT ExpID FROM Expense)", Session("cnGlobal"))
            ' The count is above zero only for an activity ID that is not also an expense ID, and
            ' that decides the checkbox.
            cmd.Parameters.AddWithValue("?", txtItemIDajxForPoDet.Text.Trim)
            chkdServiceOrExp.Checked = CInt(cmd.ExecuteScalar()) > 0
        End Using
        '**********Start Code : gets the item rate and adds it to the PO detail Amount
        If Not Me.txtProjectIDajxForPoDet.Text.Trim = "" And Not Me.txtItemIDajxForPoDet.Text.Trim = "" Then

            ' Rates are looked up only when both the project and the item are filled in.
            fp_HandleSFS_EFSRates()

            Me.TxtDescription.Focus()

        End If

        ' In ASP.NET the last Focus call on a page wins, so focus always ends on units, even after
        ' the description was focused above.
        Me.txtUnits.Focus()
        '**********End Code : gets the item rate and adds it to the PO detail Amount
    End Sub
    ''' <summary>
    ''' Service lines take their rate from fp_getRatesfromSFS and expense lines from
    ''' fp_getRatesfromEFS. Both branches write dblRate into the rate box whether or not the lookup
    ''' succeeded, and dblRate starts at 0. The amount is then units times rate, so 2 units at 37.5
    ''' give 75. txtrate is the same control as txtRate, since VB names ignore case.
    ''' </summary>
    Private Sub fp_HandleSFS_EFSRates()

        'Get Rates from the SFS in case of a service item, otherwise from the EFS

        Dim blnGetRatesfromEFS As Boolean = False
        Dim dblRateBase As Double
        Dim blnGetRatesfromSFS As Boolean = False

        Dim dblRate As Double
        Dim dblEFSUOM As Double
        Dim intVendorType As Integer
        Dim dblEFSStartQty As Double
        Dim dblEFSEndQty As Double
        Dim dblEFSRateOther As Double

        If Me.chkdServiceOrExp.Checked = True Then  'get SFS rates in case of service record.

            blnGetRatesfromSFS = fp_getRatesfromSFS(Me.txtProjectIDajxForPoDet.Text, Me.TxtAjxVendor.Text, Me.txtItemIDajxForPoDet.Text, dblRateBase, dblRate)
            If blnGetRatesfromSFS = True Then
                Me.txtrate.Text = dblRate
            Else
                Me.txtrate.Text = dblRate
            End If

        Else

            blnGetRatesfromEFS = fp_getRatesfromEFS(Me.txtProjectIDajxForPoDet.Text, Me.TxtAjxVendor.Text, Me.txtItemIDajxForPoDet.Text, dblRateBase, _
                                                    dblRate, dblEFSUOM, dblEFSStartQty, _
                                                    dblEFSEndQty, dblEFSRateOther, intVendorType)

            If blnGetRatesfromEFS = True Then   'if EFS has rates for the selected Item then prefill the rate
                Me.txtrate.Text = dblRate
            Else
                Me.txtrate.Text = dblRate
            End If

        End If

        'NOW CHANGE AMOUNT WHEN RATE IS TYPED

        'Amount = Unit * Rate

        Me.txtAmount.Text = CDbl(Me.txtUnits.Text) * CDbl(Me.txtrate.Text)

    End Sub


    ''' <summary>
    ''' Columns 8, 9 and 10 are assumed to be Unit, Rate and Amount. The same indexes are used for
    ''' the header tooltips and the currency formatting.
    ''' </summary>
    Private Sub GridPODetail_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridPODetail.Init
        gf_ApplyDecimalFormatterToGridColumn(New Object() {Me.GridPODetail.Columns(8), _
                                                       Me.GridPODetail.Columns(9), Me.GridPODetail.Columns(10)}, New Object() {"Unit", "Rate", "Amount"})
    End Sub
    ''' <summary>
    ''' Records which row command was clicked in ViewState("action"). Any other argument leaves the
    ''' earlier value in place.
    ''' </summary>
    Protected Sub GridPODetail_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles GridPODetail.ItemCommand
        Dim strArgument As String
        strArgument = e.CommandArgument.ToString
        If strArgument = "SelectRow" Then
            ViewState("action") = "Select"
        ElseIf strArgument = "DeleteRow" Then
            ViewState("action") = "Delete"
        End If


    End Sub
    ''' <summary>
    ''' Header tooltips are set by fixed cell index, so the grid must have at least 14 columns in
    ''' this order.
    ''' </summary>
    Private Sub GridPODetail_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles GridPODetail.ItemCreated
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(4).ToolTip = "Project ID"
            e.Item.Cells(5).ToolTip = "Client ID"
            e.Item.Cells(6).ToolTip = "Item ID (Service or Expense) "
            e.Item.Cells(7).ToolTip = "Item Description"
            e.Item.Cells(8).ToolTip = "Units In Hand"
            e.Item.Cells(9).ToolTip = "Item Rate"
            e.Item.Cells(10).ToolTip = "Total Amount"
            e.Item.Cells(11).ToolTip = "Is item Service or Expense"
            e.Item.Cells(12).ToolTip = "Click the pencil image to edit"
            e.Item.Cells(13).ToolTip = "Click the red round icon to delete line item"


        End If

    End Sub



    ''' <summary>
    ''' Formats the amount as currency and decides whether each data row's delete button stays
    ''' usable. Delete is disabled when cell 1 is blank, when the PO is approved ("2") and the user
    ''' may not edit approved POs, or when the user lacks update rights.
    ''' </summary>
    Protected Sub GridPODetail_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles GridPODetail.ItemDataBound
        Try
            If (e.Item.ItemType = ListItemType.Item) Or (e.Item.ItemType = ListItemType.EditItem) Or (e.Item.ItemType = ListItemType.AlternatingItem) Then
                'display the amount total  formated properly 
                If Not IsNothing(e.Item.Cells(10).Text.Trim) Then
                    ' FormatCurrency uses the current culture with Session("No_Decimals") digits:
                    ' "1234.5" with 2 digits becomes "$1,234.50" under US settings.
                    e.Item.Cells(10).Text = FormatCurrency(e.Item.Cells(10).Text.Trim, Session("No_Decimals"))
                End If

            End If
            If (e.Item.ItemType = ListItemType.Item) Or (e.Item.ItemType = ListItemType.EditItem) Or (e.Item.ItemType = ListItemType.AlternatingItem) Then
                'display the delete button
                If e.Item.Cells(1).Text.Replace("&nbsp;", "").Trim <> "" Then
                Else
                    ' Empty bound cells render as "&nbsp;", so it is stripped before testing
                    ' whether cell 1 is blank.
                    CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Enabled = False
                End If
                'for user already has rights to edit approved pos, 
                'disable delete button for approved pos

                If Session("giPurchaseOrder_AllowEditApprovedPO") = False And ViewState("ApprovalStatus") = "2" Then
                    CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Enabled = False
                    CType(e.Item.FindControl("imgDeleteButton"), ImageButton).ToolTip = "Delete disabled due to security reason"

                ElseIf Not Session("giPurchaseOrder_AllowUpdate") Then

                    'disable delete button for not availing update to the users
                    CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Enabled = False
                    CType(e.Item.FindControl("imgDeleteButton"), ImageButton).ToolTip = "Delete disabled due to security reason"
                End If

            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Paging rebinds the grid through fp_BindGrid at the newly chosen page index.
    ''' </summary>
    Protected Sub GridPODetail_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles GridPODetail.PageIndexChanged
        GridPODetail.CurrentPageIndex = e.NewPageIndex
        fp_BindGrid(GridPODetail.CurrentPageIndex)
    End Sub

#End Region

End Class
