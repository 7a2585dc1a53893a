' Serves the collections invoice page: each request is checked for a live login session, product
' edition and main collection permission, and any failure writes a message and stops the response.
' On first load it fills the row-count and date dropdowns, loads the grid, and turns the user's
' invoice security string into session and view-state flags. The session flags outlive the
' request, so fp_ImplementSecurity can rebuild button states from them on every postback without
' parsing security again. fp_SetDateTextBoxVisibility then shows or hides the date boxes to match
' the period dropdown.
Imports CrystalDecisions.Web
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Math
Imports jayrock.Json.Conversion
Imports System.Web.Services
Imports classes

Partial Public Class CollectionInvoices
    Inherits System.Web.UI.Page

#Region "  Web Form Designer Generated Code  "

#End Region

#Region "Page Level Events"
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        '# Check if the session variable "ID" has already been set or not.  This variable is set in Default.aspx.
        '# This is to determine if the user has logged in from the login screen or by directly typing the path to this page.
        '# If the user has entered directly the path to this page then the Session("ID") variable is not set.  This is an indication that the user has not first logged on via the
        '# login (Default.aspx) page. 
        If Session("ID") <> Session.SessionID Then
            ' Response.End stops the request here, so no later check or grid loading runs for a
            ' user who did not come through the login page.
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' An empty Mode is allowed only in the Enterprise edition; other editions get the edition
        ' message and the request ends.
        If Session("Mode") = "" Then
            If gs_ProdFlavorFullName <> "Enterprise" Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_ProdFlavorPermissionMessage)
                Response.End()
            End If
        End If

        If Session("MainSecurity_Collection") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Everything from here runs only for users who passed all three gates above.
        gp_AddGlobalClientVar(Page)

        If Not Page.IsPostBack Then
            '# Fill the DropDownList
            gp_FillNumofGridRowsDropdown(ddRows)

            ' fp_GetIRSecurity can itself end the response when read rights are off, so the grid
            ' loaded here is never sent in that case.
            ldgrd()
            fp_GetIRSecurity(Session("gs_UserID").ToString)
            Call fp_CreateGridTable()
            fp_FillFromToCombos()
            Call fp_FillDatedd()
            fp_setListAttributes()

            ''#Make the Date format as per the region settings for the text box type ext DatePickerDateFilter_From and gridDatePickerDateFilter_To
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
            ' The client gets the short date pattern in lower case with a two-digit year, e.g.
            ' "M/d/yyyy" becomes "m/d/yyyy" and then "m/d/yy".
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")

            ' Sorting starts with no field and a descending order, and these values persist in
            ' session across postbacks.
            Session("Collection_IR_LastSortField") = ""
            Session("Collection_IR_LastSortOrder") = "DESC"
            ' Grid columns 11 to 16 start hidden on first load only; gp_SetColumnChooserSettings
            ' below runs on every request after this.
            gridIR.Columns(11).Visible = False
            gridIR.Columns(12).Visible = False
            gridIR.Columns(13).Visible = False
            gridIR.Columns(14).Visible = False
            gridIR.Columns(15).Visible = False
            gridIR.Columns(16).Visible = False
            fp_FillDateTextBox()
            ' The handler returns false, so clicking Close loads Home in the parent's parent frame
            ' without posting this page back.
            lnkClose.Attributes.Add("onclick", "javascript:parent.parent.pageLoad('Home.aspx', 'ts_home', 'Home', 'btnhome');return false;")
            cmdClose.Attributes.Add("onclick", "javascript:parent.parent.pageLoad('Home.aspx', 'ts_home', 'Home', 'btnhome');return false;")

            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/collection.htm',false)")
        End If

        ' These three calls run on every request, postbacks included, and read the session flags
        ' set on first load.
        gp_SetColumnChooserSettings(gridIR, Session, "CollectionInvoices")

        fp_ImplementSecurity()
        fp_SetDateTextBoxVisibility()

    End Sub
#End Region

#Region " Functions"
    ''' <summary>
    ''' Every flag starts True, so with security off everything is allowed; with security on, each
    ''' parsed bit of 0 turns its flag False.
    ''' </summary>
    Private Sub fp_GetIRSecurity(ByVal UID As String)
        Dim lsSecuritySettingString As String

        Dim iCnt As Int16
        Dim iPos As Int16
        ' The array has 21 slots (0 to 20); only slots 0 to 19 are defaulted and read below.
        Dim iaSecurityBits(20) As Byte

        Session("Collection_AllowRead_IR") = True
        Session("Collection_AllowUpdate_IR") = True
        Session("Collection_AllowtoReverseInvs_IR") = True
        Session("Collection_AllowtoPrintPrevInvs_IR") = True
        Session("Collection_AllowEditMemo_IR") = True
        Session("Collection_AllowRUDAllEmpData_IR") = True
        Session("Collection_AllowEmailInvoices_IR") = True
        Session("Collection_AllowPrintStatements_IR") = True
        Session("Collection_AllowChangeInvNum_IR") = True
        Session("giCollection_SkipEmployeeControl") = True
        Session("Collection_AllowEditingOfPostedInvoice") = True
        Session("Collection_AllowToBill_BR") = True
        Session("Collection_AllowToPostInvoices_IR") = True
        Session("Collection_AllowApprove_IR") = True
        Session("Collection_AllowEditingofApprovedInvoice_IR") = True
        Session("Collection_AllowCreateLateFeeInvoices_IR") = True

        ''#New implementation of security - v9.1
        Me.ViewState("AllowToReverseDraftedInv_IR") = True
        Me.ViewState("AllowToReversePostedInv_IR") = True
        Me.ViewState("AllowEditNetBillAmountOnLateFee_IR") = True

        'Generate the security setting array
        For iCnt = 0 To 19
            ' The string "1" is converted to the Byte 1, so each bit defaults to allowed.
            iaSecurityBits(iCnt) = "1"
        Next

        If Session("gb_SecurityOn") = True Then
            lsSecuritySettingString = gf_GetSecuritySettings(SecurityModuleID.COLL_INVOICESANDPAY, UID, Session("cnGlobal"), True, False)
            ' One Replace pass skips every other gap in a run of empty fields, so it is repeated:
            ' "0|||1" becomes "0|1||1" and then "0|1|1|1", making empty fields allowed.
            lsSecuritySettingString = lsSecuritySettingString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' A leading pipe marks the entity-based format; the first and last characters are
            ' stripped, e.g. "|1|0|1|" (7 chars) becomes Mid(s, 2, 5) = "1|0|1".
            If Left(lsSecuritySettingString, 1) = "|" Then
                'The UID has the Entity based security setting
                lsSecuritySettingString = Mid(lsSecuritySettingString, 2, lsSecuritySettingString.Length - 2)
            End If


            ' Stepping by 2 reads one character per field past its delimiter: "1|0|1" yields bits
            ' 1, 0, 1. iPos starts at the Int16 default of 0.
            For iCnt = 0 To Len(Trim(lsSecuritySettingString)) - 1 Step 2
                Try
                    ' The slot is set to 1 first, so if the next conversion throws on a non-digit
                    ' the bit stays allowed; past slot 20 both assignments throw and the extra
                    ' fields are ignored.
                    iaSecurityBits(iPos) = "1"
                Catch
                End Try
                Try
                    iaSecurityBits(iPos) = lsSecuritySettingString.Substring(iCnt, 1)
                Catch
                End Try
                iPos = iPos + 1
            Next iCnt

            If iaSecurityBits(0) = 0 Then
                Session("Collection_AllowRead_IR") = False
            End If

            ' Without read permission the page shows the security message and stops before any
            ' other flag is set.
            If Session("Collection_AllowRead_IR") = False Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            '#Validation change as per the new implementation of security  - 9.1
            If gf_GetSingleSecuritySetting(FormSecurity_Invoices.COLLECTION_INVDATA_ALLOWREAD, 0, 1) = False Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            ' Bits 1 to 8 map one-to-one onto session flags; bits 9 and 10 are not read here.
            If iaSecurityBits(1) = 0 Then
                Session("Collection_AllowUpdate_IR") = False
            End If

            If iaSecurityBits(2) = 0 Then
                Session("Collection_AllowtoReverseInvs_IR") = False
            End If

            If iaSecurityBits(3) = 0 Then
                Session("Collection_AllowtoPrintPrevInvs_IR") = False
            End If

            If iaSecurityBits(4) = 0 Then
                Session("Collection_AllowEditMemo_IR") = False
            End If

            If iaSecurityBits(5) = 0 Then
                Session("Collection_AllowRUDAllEmpData_IR") = False
            End If

            If iaSecurityBits(6) = 0 Then
                Session("Collection_AllowEmailInvoices_IR") = False
            End If

            If iaSecurityBits(7) = 0 Then
                Session("Collection_AllowPrintStatements_IR") = False
            End If

            If iaSecurityBits(8) = 0 Then
                Session("Collection_AllowChangeInvNum_IR") = False
            End If

            ' With fewer than 5 paid users, employee control is always skipped whatever bit 11
            ' says.
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                Session("giCollection_SkipEmployeeControl") = True
            Else
                ' Unlike the other bits, this one sets the flag both ways rather than only
                ' clearing it.
                Session("giCollection_SkipEmployeeControl") = (iaSecurityBits(11) <> 0)
            End If

            If iaSecurityBits(12) = 0 Then
                Session("Collection_AllowEditingOfPostedInvoice") = False
            End If


            ' Bit 13 controls posting; AllowToBill_BR is not driven from this module but from the
            ' time and expenses string below.
            If iaSecurityBits(13) = 0 Then
                Session("Collection_AllowToPostInvoices_IR") = False
            End If

            If iaSecurityBits(14) = 0 Then
                Session("Collection_AllowApprove_IR") = False
            End If

            If iaSecurityBits(15) = 0 Then
                Session("Collection_AllowEditingofApprovedInvoice_IR") = False
            End If

            If iaSecurityBits(16) = 0 Then
                Session("Collection_AllowCreateLateFeeInvoices_IR") = False
            End If

            ' Bits 17 to 19 go to view state, not session, so they stay with this page instance
            ' rather than the user's session.
            If iaSecurityBits(17) = 0 Then
                Me.ViewState("AllowToReverseDraftedInv_IR") = False
            End If

            If iaSecurityBits(18) = 0 Then
                Me.ViewState("AllowToReversePostedInv_IR") = False
            End If

            If iaSecurityBits(19) = 0 Then
                Me.ViewState("AllowEditNetBillAmountOnLateFee_IR") = False
            End If


            ' The time and expenses module string is parsed the same way into the same array.
            lsSecuritySettingString = gf_GetSecuritySettings(SecurityModuleID.TIME_EXPENSES, UID, Session("cnGlobal"), True, False)
            lsSecuritySettingString = lsSecuritySettingString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            If Left(lsSecuritySettingString, 1) = "|" Then
                'The UID has the Entity based security setting
                lsSecuritySettingString = Mid(lsSecuritySettingString, 2, lsSecuritySettingString.Length - 2)
            End If

            ' iPos is reset because the array is reused; slots past the new string's length keep
            ' values left from the invoice parse.
            iPos = 0
            For iCnt = 0 To Len(Trim(lsSecuritySettingString)) - 1 Step 2
                Try
                    iaSecurityBits(iPos) = "1"
                Catch
                End Try
                Try
                    iaSecurityBits(iPos) = lsSecuritySettingString.Substring(iCnt, 1)
                Catch
                End Try
                iPos = iPos + 1
            Next iCnt

            ' Only bit 2 of the time and expenses settings is used, and it decides billing
            ' permission.
            If iaSecurityBits(2) = 0 Then
                Session("Collection_AllowToBill_BR") = False
            End If

        End If

        ' The client receives the text "True" or "False", with security off too (the rows' payment links read it). The
        ' finer payment-read setting is consulted only when main payment security is "True".
        Hdn_AllowReadPayment.Value = CStr(Session("MainSecurity_PAYMENT"))
        If Hdn_AllowReadPayment.Value = "True" Then
            ' The Boolean result is stored as the text "True" or "False", the same form the client
            ' reads when security is off.
            Hdn_AllowReadPayment.Value = gf_GetSingleSecuritySetting(FormSecurity_Payments.COLLECTION_PAYMENT_ALLOWREAD, 0, 11)
        End If
    End Sub

    ''' <summary>
    ''' On first load an enabled billing-through setting forces the period to "As Of". On every
    ''' request one of three layouts is applied: "As Of" shows only the To box at 626px, "Custom"
    ''' shows both boxes and labels with To at 710px, and any other period hides all four.
    ''' </summary>
    Private Sub fp_SetDateTextBoxVisibility()
        Dim strPTOSetting As String
        If Not IsPostBack Then
            ' The setting defaults to "0", which CBool turns into False, so the period is left
            ' unchanged when nothing is stored.
            strPTOSetting = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMBILLREV_BILLINGTHROUGH", "0", False, "")
            If CBool(strPTOSetting) = True Then
                ddPTOPeriod.Text = "As Of"
                txtDateFrom1.Text = CStr(Session("gd_FromDate"))
                ' An existing To date is kept; only an empty box gets today's short date.
                If txtDateTo1.Text = "" Then
                    txtDateTo1.Text = Now.ToShortDateString()
                End If
            End If
        End If
        If (ddPTOPeriod.Text.ToUpper = "AS OF") Then
            txtDateFrom1.Style.Add("display", "none")
            txtDateFrom1.Style.Add("visibility", "hidden")
            txtDateTo1.Style.Add("display", "block")
            txtDateTo1.Style.Add("visibility", "visible")
            txtDateTo1.Style.Add("left", "626px")
            lblDateFrom.Style.Add("display", "none")
            lblDateTo.Style.Add("display", "none")
        Else
            If ddPTOPeriod.Text.ToUpper <> "CUSTOM" Then
                txtDateFrom1.Style.Add("display", "none")
                txtDateFrom1.Style.Add("visibility", "hidden")
                txtDateTo1.Style.Add("display", "none")
                txtDateTo1.Style.Add("visibility", "hidden")
                lblDateFrom.Style.Add("display", "none")
                lblDateTo.Style.Add("display", "none")
            Else
                txtDateFrom1.Style.Add("display", "block")
                txtDateFrom1.Style.Add("visibility", "visible")
                txtDateTo1.Style.Add("display", "block")
                txtDateTo1.Style.Add("visibility", "visible")
                txtDateTo1.Style.Add("left", "710px")
                lblDateFrom.Style.Add("display", "block")
                lblDateTo.Style.Add("display", "block")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on every request and reads only the session flags, so it depends on fp_GetIRSecurity
    ''' having run earlier in the session.
    ''' </summary>
    Private Sub fp_ImplementSecurity()
        If Session("Collection_AllowUpdate_IR") = False Then
            cmdReverse.Enabled = False
            lnkReverse.Enabled = False
            lnkCalLateFee.Enabled = False

        Else
            ' With update allowed, reversing follows its own flag; without update it stays
            ' disabled regardless.
            cmdReverse.Enabled = CType(Session("Collection_AllowtoReverseInvs_IR"), Boolean)
            lnkReverse.Enabled = CType(Session("Collection_AllowtoReverseInvs_IR"), Boolean)

        End If
        cmdPrint.Enabled = CType(Session("Collection_AllowtoPrintPrevInvs_IR"), Boolean)
        lnkPrint.Enabled = CType(Session("Collection_AllowtoPrintPrevInvs_IR"), Boolean)
        cmdPrint.ToolTip = "feature disabled due to security"
        lnkPrint.ToolTip = "feature disabled due to security"
        ' This runs after the update branch, so the late-fee link's final state comes from the
        ' late-fee flag alone.
        lnkCalLateFee.Enabled = CType(Session("Collection_AllowCreateLateFeeInvoices_IR"), Boolean)
        cmdApprove.Enabled = CType(Session("Collection_AllowApprove_IR"), Boolean)
        lnkApprove.Enabled = CType(Session("Collection_AllowApprove_IR"), Boolean)

    End Sub

#End Region

End Class
