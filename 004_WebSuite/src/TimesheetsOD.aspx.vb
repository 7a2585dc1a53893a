' Code-behind for a timesheet page that restores a user's saved display choices and turns stored
' security rows into per-user timesheet flags kept in Session and ViewState. fp_GetLastUserInfo
' parses a comma-separated settings string into the view-by, period, date, row-count and checkbox
' controls. It reads the giTERUDNUrTEs and gi_TEAllow_RUD_EmpMNGR flags, which
' fp_GetTimeCardUserSecurity writes. That method decodes two pipe-delimited security rows into
' byte arrays and ends the response for users barred from the module. fp_ControlStylesforMAC shows
' or hides custom-field controls from session values.
#Region "Imports"
Imports Microsoft.VisualBasic
Imports System
Imports System.Data.OleDb
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
#End Region

Partial Class TC1_AJAX
    Inherits System.Web.UI.Page

#Region "Web Form Designer Generated Code"

#End Region


    Private Sub fp_GetLastUserInfo()
        ' Any failing statement, such as an index past the end of the split array or a non-numeric
        ' entry in a CType, is skipped and execution resumes at the next line, so a short or
        ' malformed settings string restores whatever it can.
        On Error Resume Next
        Dim ls_Temp As String
        Dim ls_GetResults() As String
        Dim ls_UserID As String

        ls_UserID = Ucase(Session("gs_UserID"))
        ' The default "0" splits into a single entry (Ubound 0), which sends a first-time user to
        ' the today's-date branch at the bottom.
        ls_Temp = gf_GetSettings(Session("cnGlobal"), "TCSV_DisplaySettings", "0", True, ls_UserID)

        ls_GetResults = Split(ls_Temp, ",")

        ' Entry layout: 0 view-by index, 1 employee/project ID, 2 period, 3 to 5 month/day/year
        ' indexes, 6 rows, 7 filters, 9 to 11 checkboxes; entry 8 is not read here.
        If Ubound(ls_GetResults) > 2 Then
            cmbViewBy.Items(0).Text = CType(Session("gs_Employee_CusLabels_0"), String)
            cmbViewBy.Items(1).Text = CType(Session("gs_Project_CusLabels_0"), String)
            cmbViewBy.Items(2).Text = CType(Session("VNDRCustonLabel"), String)
            cmbViewBy.SelectedIndex = CType(ls_GetResults(0), Integer)
            ' The two labels swap with the view mode: 0 is employee, 1 is project, and any other
            ' index is vendor.
            If cmbViewBy.SelectedIndex = 0 Then
                lblEmpProj.Text = Session("gs_Employee_CusLabels_0")
                lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
            ElseIf cmbViewBy.SelectedIndex = 1 Then
                lblEmpProj.Text = Session("gs_Project_CusLabels_0")
                lblEmpProj2.Text = Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel") & ":"
            Else
                lblEmpProj.Text = Session("VNDRCustonLabel")
                lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
            End If
            
            ' When this flag is False the remembered ID is not put back into the text box and
            ' control jumps straight to the project status check.
            If Session("giTERUDNUrTEs") = False Then
                GoTo ContinueHere
            End If
            txtEmpProj.Text = ls_GetResults(1)

            If (Session("gs_UserID") <> "") And Session("gs_UserID").ToString.ToUpper() <> "SUPERVISOR" Then
                If Session("giTERUDNUrTEs") = False Then
                    If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
                        GoTo ContinueHere
                    End If
                    ' In employee or vendor view the field is forced to the logged-in user's own
                    ' ID and locked; it is cleared when the user type does not match the mode (a
                    ' vendor in employee view, a non-vendor in vendor view).
                    If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then   'if view by employee()
                        txtEmpProj.Text = Session("gs_UserID")
                        If (cmbViewBy.SelectedIndex = 0) And (Session("gs_IsLoggedInUserVendor") = True) Then      'If it's vendor rec,make UserID text as empty.
                            txtEmpProj.Text = ""
                        ElseIf cmbViewBy.SelectedIndex = 2 And Session("gs_IsLoggedInUserVendor") = False Then
                            txtEmpProj.Text = ""
                        End If
                        txtEmpProj.ReadOnly = True
                        txtEmpProj2.ReadOnly = False
                    Else
                        txtEmpProj.Text = ls_GetResults(1)
                        txtEmpProj2.ReadOnly = True
                        txtEmpProj.ReadOnly = False
                    End If
                Else
                    txtEmpProj.Text = ls_GetResults(1)
                End If
            End If

ContinueHere:
            ' In project view a remembered project whose status comes back empty or equals MAIN is
            ' dropped, so the box does not reopen on it.
            If ((cmbViewBy.SelectedIndex = 1) And ls_GetResults(1) <> "") Then
                Dim ls_Status As String
                ' Single quotes in the stored ID are doubled before the ID is placed inside the
                ' SQL literal.
                ls_Status = gf_ExecuteQueryScalar("SELECT ProjectStatus FROM Project WHERE ProjectID = '" + ls_GetResults(1).Replace("'", "''") + "';", Session("cnGlobal")) + ""
                If ((ls_Status = "") Or (ls_Status.ToUpper() = "MAIN")) Then        'Check whether the stored value is active or not
                    txtEmpProj.Text = ""
                End If
            End If
            ' These entries are list positions, not values, so they only restore correctly while
            ' the dropdowns keep the same item order.
            cmbPeriod.SelectedIndex = CType(ls_GetResults(2), Integer)
            ddMonth.SelectedIndex = CType(ls_GetResults(3), Integer)
            ddDay.SelectedIndex = CType(ls_GetResults(4), Integer)
            ddYear.SelectedIndex = CType(ls_GetResults(5), Integer)
            ddRows.SelectedIndex = CType(ls_GetResults(6), Integer)
            chkFilters.Checked = CType(ls_GetResults(7), Boolean)
            ' Ubound > 8 means at least ten entries, but index 11 is read; with a ten- or
            ' eleven-entry string the out-of-range reads are skipped by On Error Resume Next and
            ' those checkboxes keep their current state.
            If Ubound(ls_GetResults) > 8 Then

                chkShowTotals.Checked = CType(ls_GetResults(9), Boolean)
                chkSetStartTime.Checked = CType(ls_GetResults(10), Boolean)
                chkShowControlHours.Checked = CType(ls_GetResults(11), Boolean)

            Else

                chkShowTotals.Checked = False
                chkSetStartTime.Checked = False
                chkShowControlHours.Checked = False

            End If
        Else
            ' Dropdowns are zero-based: on March 15 the month index is 2 and the day index is 14,
            ' while the year is matched by its value.
            ddMonth.SelectedIndex = DateTime.Now.Month - 1
            ddDay.SelectedIndex = DateTime.Now.Day - 1
            ddYear.SelectedValue = DateTime.Now.Year
        End If
    End Sub

    Private Sub fp_ControlStylesforMAC()

        ' The flag is compared with the string "True"; the label text is replaced only when a
        ' custom label is set.
        If Session("HasCustomField1") = "True" Then
            lblTEOther1.Visible = True
            txtTEOther1.Visible = True
            If Session("LabelCustomField1") <> "" Then
                lblTEOther1.Text = Session("LabelCustomField1")
            End If
        Else
            lblTEOther1.Visible = False
            txtTEOther1.Visible = False
        End If


        ' The three Other fields are shown whatever the session holds.
        lblOther1.Visible = True
        txtOther1.Visible = True
        lblOther2.Visible = True
        txtOther2.Visible = True
        lblOther3.Visible = True
        txtOther3.Visible = True
    End Sub

    Private Sub fp_GetTimeCardUserSecurity(ByVal UID As String)
        Dim ii_Pos As Short
        Dim ii_Rtn As Short
        Dim lsRowSecurity As String = ""
        ' VB array bounds are upper indexes, so these hold 39 slots (0 to 38) and 5 slots (0 to
        ' 4).
        Dim ii_Array(38) As Byte
        Dim ii_ArrayPrev(4) As Byte


        'initialize settings to true base on current functionality
        Session("giAllowToUseTC") = True                   'Allow to use Timecard  changes based on SW_Security
        Session("Module_AllowToUse_SV_Only") = True
        Session("Module_AllowToUse_STC_Only") = True

        ' Grants start True and restrictions (hide cost rate, ApplyPConEC, self-editing only,
        ' hidden accounts) start False; these remain the final values for SUPERVISOR and whenever
        ' security is off.
        Session("giTEAllowUpdate") = True
        Session("giTEAllowDelete") = True
        Session("giTEAllowAddNew") = True
        Session("giTERUDNUrTEs") = True
        Session("giAllowToApproveTEs") = True
        Session("giAllowBN_NB") = True      'Billable/Non-Billable
        Session("giTEAllowPrint") = True
        Session("giTEAdjustDateBeyondSystemSettings") = True
        Session("gi_TEAllowBilledEdit") = True
        Session("giTEAllowMemo") = True
        Session("gi_TEShowBill_CostRates") = True
        Session("gi_TEAllowDescriptionEdit") = True        'New Justification
        Session("gi_TEAllowPostedEdit") = True
        Session("gi_TEAllow_RUD_EmpMNGR") = True
        Session("gi_TEAllow_OT") = True
        Session("giTEAccesTopEval") = True
        Session("gi_TEAllowApproveOwnTime") = True
        Session("gi_ShowSubmitOptionsWhenSubmittingTime") = True
        Session("gi_TEShowClassification") = True
        Session("giTE_SkipEmployeeControl") = True
        Session("fbAllowCopyPate") = True
        Session("gi_TEHideCostRate") = False
        ViewState("gi_TEShowCustom_1") = True
        ViewState("gi_TEShowCustom_2") = True
        ViewState("gi_TEShowCustom_3") = True
        Session("giTE_ApplyPConEC") = False
        Session("giTE_SelfEditingOnly") = False
        ViewState("giTE_HideIncomeAccount") = False
        ViewState("giTE_HideExpenseAccount") = False


        ' SUPERVISOR leaves with the defaults and never reaches the kick-out check below.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then Exit Sub
        'just in case the setting settings objects are tampered in the DB somehow
        '- need to set something since security is off and most of them are initialized to false
        For ii_Pos = 0 To ii_Array.Length - 1
            ' The string "1" converts to Byte 1, so any position the stored row does not cover
            ' counts as granted.
            ii_Array(ii_Pos) = "1"
        Next
        lsRowSecurity = gf_GetSecuritySettings(8, UID, Session("cnGlobal"), True, False)
        ' Empty fields become 1. A single Replace leaves every other empty field in a run, so it
        ' is repeated; for example "|1||0|" becomes "|1|1|0|".
        lsRowSecurity = lsRowSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        If Left(lsRowSecurity, 1) = "|" Then
            ' Mid with length - 2 drops both the leading and the trailing character, so "|1|1|0|"
            ' becomes "1|1|0".
            lsRowSecurity = Mid(lsRowSecurity, 2, lsRowSecurity.Length - 2)
        End If
        ' Each field is taken as one character at an even position: "1|1|0" (length 5) is read at
        ' positions 0, 2 and 4 into slots 0, 1 and 2.
        For ii_Pos = 0 To Len(Trim(lsRowSecurity)) - 1 Step 2
            Try
                ' Resetting to 1 first means a character that cannot convert to Byte leaves the
                ' slot granted; both Try blocks also swallow writes past slot 38, so extra fields
                ' are ignored.
                ii_Array(ii_Rtn) = "1"
            Catch
            End Try
            Try
                ii_Array(ii_Rtn) = lsRowSecurity.Substring(ii_Pos, 1)
            Catch
            End Try
            ii_Rtn += 1
        Next
        ' The decoded positions only take effect while security is on; otherwise the defaults
        ' above stand.
        If Session("gb_SecurityOn") = True Then
            'new layout of data to be compatible to VB programming - see the RowSecurity.aspx page for correct layout
            If ii_Array(0) = 0 Then Session("giAllowToUseTC") = False
            If ii_Array(1) = 0 Then Session("giTEAllowUpdate") = False
            If ii_Array(2) = 0 Then Session("giTEAllowDelete") = False
            If ii_Array(3) = 0 Then Session("giTEAllowAddNew") = False
            If ii_Array(4) = 0 Then Session("giTERUDNUrTEs") = False
            If ii_Array(6) = 0 Then Session("giAllowToApproveTEs") = False
            If ii_Array(7) = 0 Then Session("giAllowBN_NB") = False
            If ii_Array(9) = 0 Then Session("giTEAccesTopEval") = False
            If ii_Array(10) = 0 Then Session("giTEAllowPrint") = False
            If ii_Array(11) = 0 Then Session("fbAllowCopyPate") = False
            If ii_Array(12) = 0 Then Session("giTEAdjustDateBeyondSystemSettings") = False
            If ii_Array(13) = 0 Then Session("gi_TEAllowBilledEdit") = False
            If ii_Array(14) = 0 Then Session("giTEAllowMemo") = False
            If ii_Array(15) = 0 Then Session("gi_TEShowBill_CostRates") = False
            If ii_Array(16) = 0 Then Session("gi_TEAllowPostedEdit") = False
            If ii_Array(17) = 0 Then Session("gi_TEAllowDescriptionEdit") = False           'New Justification
            If ii_Array(18) = 0 Then Session("gi_TEAllow_RUD_EmpMNGR") = False
            If ii_Array(19) = 0 Then Session("gi_TEAllow_OT") = False
            If ii_Array(20) = 0 Then Session("gi_ShowSubmitOptionsWhenSubmittingTime") = False
            If ii_Array(21) = 0 Then Session("gi_TEAllowApproveOwnTime") = False
            ' Unlike the others, positions 26 and 34 to 37 switch a restriction on when they are
            ' 1.
            If ii_Array(26) = 1 Then Session("gi_TEHideCostRate") = True
            If ii_Array(27) = 0 Then Session("gi_TEShowClassification") = False
            If ii_Array(28) = 0 Then ViewState("gi_TEShowCustom_1") = False
            If ii_Array(29) = 0 Then ViewState("gi_TEShowCustom_2") = False
            If ii_Array(30) = 0 Then ViewState("gi_TEShowCustom_3") = False
            If ii_Array(31) = 0 Then Session("Module_AllowToUse_SV_Only") = False
            If ii_Array(32) = 0 Then Session("Module_AllowToUse_STC_Only") = False
            If ii_Array(34) = 1 Then Session("giTE_ApplyPConEC") = True
            If ii_Array(35) = 1 Then Session("giTE_SelfEditingOnly") = True
            If ii_Array(36) = 1 Then ViewState("giTE_HideIncomeAccount") = True
            If ii_Array(37) = 1 Then ViewState("giTE_HideExpenseAccount") = True

            ' With fewer than five paid users employee control is always skipped; otherwise CBool
            ' maps position 22 so that 0 gives False and any other byte gives True.
            If gvi_NumOfPaidUsers < 5 Then
                Session("giTE_SkipEmployeeControl") = True
            Else
                Session("giTE_SkipEmployeeControl") = CBool(ii_Array(22))
            End If

        End If

        'now if not timecard user then kick the user out of this module
        If Session("giAllowToUseTC") = False OrElse Session("Module_AllowToUse_SV_Only") = False Then
            ' Position 0 or position 31 being 0 lands here; Response.End stops the page so nothing
            ' after this runs for the user.
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        'Controls to see the System Admin -> Application setup of TimeEntry setup 

        For ii_Pos = 0 To ii_ArrayPrev.Length - 1
            ii_ArrayPrev(ii_Pos) = "1"
        Next
        ' Setting 31 is decoded the same way into the five-slot array.
        lsRowSecurity = gf_GetSecuritySettings(31, UID, Session("cnGlobal"), True, False)
        lsRowSecurity = lsRowSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        If Left(lsRowSecurity, 1) = "|" Then
            lsRowSecurity = Mid(lsRowSecurity, 2, lsRowSecurity.Length - 2)
        End If
        ' ii_Rtn still holds the field count from the first pass and must restart at slot 0.
        ii_Rtn = 0
        For ii_Pos = 0 To Len(Trim(lsRowSecurity)) - 1 Step 2
            Try
                ii_ArrayPrev(ii_Rtn) = "1"
            Catch
            End Try
            Try
                ii_ArrayPrev(ii_Rtn) = lsRowSecurity.Substring(ii_Pos, 1)
            Catch
            End Try
            ii_Rtn += 1
        Next

        ' Either of the first two positions being 0 clears project control; nothing here sets it
        ' True, so otherwise it keeps its prior session value.
        If ii_ArrayPrev(0) = 0 Then Session("gi_AllowProjectControl") = False
        If ii_ArrayPrev(1) = 0 Then Session("gi_AllowProjectControl") = False

    End Sub


End Class
