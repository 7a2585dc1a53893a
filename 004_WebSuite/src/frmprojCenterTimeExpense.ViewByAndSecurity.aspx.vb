' Drives the view-by and range pickers of a project time and expense page and loads the current
' user's time card and expense log permissions into session and view state. Changing the view-by
' list refills the from/to pickers, rewires the list-popup buttons, relabels the page and
' repopulates the reviewer grid, in that order. Pre-render reattaches client-side handlers on each
' request and disables printing when both print permissions are off. The two security routines
' first set every flag to its default and then clear flags from a pipe-delimited security string,
' except for the supervisor account, which keeps all defaults.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.Security
Imports CrystalDecisions.Shared
Imports System.Drawing
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Net.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class ProjectCenter_frmprojCenterTimeExpense
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Chooses between two picker styles for the from/to range: bound dropdowns for view-by
    ''' positions 3, 4 and 6, or free-text boxes with popup list buttons for all others. Any
    ''' exception is swallowed, so a failure leaves the controls as they were.
    ''' </summary>
    Private Sub fp_FillFromToCombos()
        Try
            Dim myTable As New DataTable()
            Dim tCmbFrom As New DataTable
            ' The view-by entries are matched by their displayed caption, which is built from a
            ' per-session custom label plus "s", so the caption text must follow that pattern to
            ' match.
            Dim lsCaption As String = cmbViewBy.SelectedItem.Text
            cmbFrom.DataValueField = "ID"
            cmbFrom.DataTextField = "ID"
            cmbTo.DataValueField = "ID"
            cmbTo.DataTextField = "ID"
            blnFilter = CBool(chkFilters.Checked)
            ' Only the project caption fills the table. Any other caption leaves myTable as an
            ' empty DataTable, so binding it gives empty dropdowns.
            Select Case lsCaption
                    ' 0 'Project

                Case Session("gs_Project_CusLabels_0") & "s"
                    myTable = ff_Build_ddTables("Projects", blnFilter, UCase(Session("gs_UserID")), CInt(Session("MaximumRecords")), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDb.OleDbConnection))

            End Select

            ' The picker layout changes only while the session is marked as not expired.
            ' SessionExpired is compared as the string "False".
            If Session("SessionExpired") = "False" Then
                If cmbViewBy.SelectedIndex = 3 Or cmbViewBy.SelectedIndex = 4 Or cmbViewBy.SelectedIndex = 6 Then
                    cmbFrom.Visible = True
                    cmbTo.Visible = True
                    txtTo.Visible = False
                    txtFrom.Visible = False
                    imgListFrom.Visible = False
                    imgListTo.Visible = False

                    cmbFrom.DataSource = myTable
                    cmbFrom.DataBind()
                    cmbTo.DataSource = myTable
                    cmbTo.DataBind()
                    cmbFrom.Focus()
                Else
                    txtTo.Visible = True
                    txtFrom.Visible = True
                    cmbFrom.Visible = False
                    cmbTo.Visible = False
                    imgListFrom.Visible = True
                    imgListTo.Visible = True

                    cmbFrom.Items.Clear()
                    cmbTo.Items.Clear()
                    cmbFrom.SelectedIndex = -1
                    cmbTo.SelectedIndex = -1

                    txtFrom.Focus()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Builds the project lookup table for the pickers. Only "Projects" is handled, and any other
    ''' name returns Nothing. The result is also kept in Session("RevEmpTable").
    ''' </summary>
    Private Function ff_Build_ddTables(ByVal pTableName As String, ByVal FiltersOn As Boolean, ByVal pUserID As String, ByVal MaxRecords As Integer, ByVal pDataProvider As String, ByRef CN As OleDb.OleDbConnection) As DataTable
        Dim strSQL As String = String.Empty
        Dim pDataTable As New DataTable
        Select Case pTableName
            Case "Projects" '1
                ' Access (JET) SQL has no two-argument ISNULL, so null names are blanked with
                ' IIF(ISNULL(x),'',x). Other providers use ISNULL(x,''). Both forms build a
                ' display key such as ProjectID "P1", name "Alpha", client "C9" giving "P1 |.
                ' Alpha |. C9", and a null name gives "P1 |.  |. C9".
                If pDataProvider = "JET" Then
                    strSQL = "SELECT ProjectID + ' |. ' + IIF(ISNULL(ProjectName),'',ProjectName) + ' |. ' + IIF(ISNULL(ClientID),'',ClientID)  as ID, ProjectName,ClientID, EmployeeID FROM Project "
                Else
                    strSQL = "SELECT ProjectID + ' |. ' + ISNULL(ProjectName,'') + ' |. ' + ISNULL(ClientID,'')  as ID , ProjectName,ClientID,EmployeeID FROM Project "
                End If

                ' Only active projects are offered. The clause is appended after the FROM, so it
                ' must come before any extra AND and the ORDER BY.
                strSQL = strSQL & "WHERE ((ProjectStatus = 'Active')) "

                ' When the view state flag for projects the user manages is True, rows are limited
                ' to the signed-in user's EmployeeID. The ID is read from the session, not from
                ' pUserID, and single quotes are doubled so a name like O'Neil stays inside the
                ' SQL literal.
                If Me.ViewState("giViewTEndExpForProjsImanage") = True Then
                    strSQL += " AND (" & "(EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "')) "
                End If

                strSQL = strSQL & "ORDER BY ProjectID;"


                pDataTable = gf_GetDataTable(CN, strSQL, 0, 10, MaxRecords, True)

                Session("RevEmpTable") = pDataTable
                Return pDataTable
            Case Else
                Return Nothing
        End Select
    End Function
    ''' <summary>
    ''' Selects today's date in three dropdowns. The values are unpadded strings, so month three is
    ''' "3", not "03". The lists must contain those exact values or setting SelectedValue throws.
    ''' </summary>
    Private Sub fp_SetDateToToday(ByVal ddMM As WebControls.DropDownList, ByVal ddDD As WebControls.DropDownList, ByVal ddYY As WebControls.DropDownList)
        ddMM.SelectedValue = CStr(Today.Month)
        ddDD.SelectedValue = CStr(Today.Day)
        ddYY.SelectedValue = CStr(Today.Year)
    End Sub
    ''' <summary>
    ''' The order matters: the pickers are rebuilt before their popup attributes and labels are set,
    ''' and the grid is refreshed last against the new view-by choice. The hidden focus field is
    ''' then cleared.
    ''' </summary>
    Protected Sub cmbViewBy_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged
        fp_FillFromToCombos()
        fp_setListAttributes()
        fp_SetCustomLabelsViewBy()
        fp_PopulateTEReviewerGrid(0, True)
        HidenFocus.Value = ""
    End Sub

    ''' <summary>
    ''' Attributes are added on each pre-render, so client handlers are present on every response,
    ''' including postbacks.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        fp_SetControlAttributes()
    End Sub
    Private Sub fp_SetControlAttributes()
        ' Each day, month and year dropdown of a range runs the same client-side date check,
        ' passing the IDs of its own triplet.
        ddFromDay.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")
        ddFromMonth.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")
        ddFromYear.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")
        ddToDay.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")
        ddToMonth.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")
        ddToYear.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_center_time_expense_tab.htm',false)")
        ' The popup URLs are rebuilt here so they carry the current filter checkbox state even
        ' when the view-by list did not change.
        fp_setListAttributes()

        ' Printing is turned off only when both the time entry and the expense log print
        ' permissions are False. Either one alone keeps printing on.
        If Session("giTEAllowPrintPC") = False And Session("giELAllowPrintPC") = False Then
            cmdPrint.Enabled = False
            lnkPrint.Enabled = False
        End If
        lnkShowFilters.Attributes.Add("onclick", "javascript:return CatchShowFiltersClick(this);")
        txtMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this);")

        txtMemo.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event);")
    End Sub
    ''' <summary>
    ''' Wires the from/to list buttons to open the shared list form in a popup, naming the target
    ''' text box. The filter state and the two view state permission flags go in the query string as
    ''' "True"/"False" text.
    ''' </summary>
    Private Sub fp_setListAttributes()
        blnFilter = CBool(chkFilters.Checked)
        Dim lsCaption As String = cmbViewBy.SelectedItem.Text
        Select Case lsCaption
            Case Session("gs_Project_CusLabels_0") & "s"
                imgListFrom.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtFrom&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & Me.ViewState("giAllowViewManagedOnlyRevwr") & "&pAllowViewTEExpOfProjsIManage=" & Me.ViewState("giViewTEndExpForProjsImanage") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
                imgListTo.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtTo&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & Me.ViewState("giAllowViewManagedOnlyRevwr") & "&pAllowViewTEExpOfProjsIManage=" & Me.ViewState("giViewTEndExpForProjsImanage") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")

        End Select
    End Sub
    ''' <summary>
    ''' Loads time card permissions for UID. Every flag starts permissive, except the
    ''' hide-cost-rates flag, which starts False. The supervisor account keeps these defaults. Other
    ''' users have individual flags cleared from the area 8 security string when security is on.
    ''' </summary>
    Private Sub fp_GetTimeCardUserSecurity(ByVal UID As String)
        Dim iCnt As Short
        Dim sSec As String
        Dim iCt As Short

        Dim UserSec(31) As Byte
        Dim RepUserSec(4) As Byte

        Session("giAllowToUseTCPC") = True
        Session("giTEAllowUpdatePC") = True
        Session("giTEAllowDeletePC") = True
        Session("giTEAllowAddNewPC") = True
        Session("giTERUDNUrTEs") = True 'New for Manager, Submitter ...
        Session("giAllowToApproveTEs") = True
        Session("giAllowBN_NBPC") = True
        Session("giTEAllowPrintPC") = True
        Session("giTEAdjustDateBeyondSystemSettingsPC") = True
        Session("gi_TEAllowBilledEditPC") = True
        Session("giTEAllowMemoPC") = True
        Session("gi_TEShowBill_CostRatesPC") = True
        Me.ViewState("gi_TEHideCostRates") = False 'New
        Session("gi_TEAllowPostedEditPC") = True
        Session("gi_TEAllowDescriptionEditPC") = True
        Session("gi_TEAllow_RUD_EmpMNGR") = True
        Session("gi_TEAllow_OTPC") = True
        Session("giTEAccesTopEvalPC") = True
        Session("gi_TEAllowApproveOwnTime") = True
        Session("TEAllowReadPC") = True
        Me.ViewState("gi_TEShowWUDPC") = True
        Me.ViewState("gi_TEShowClassification") = True

        Me.ViewState("gi_TEAllowAccessToOther1Other2Other3") = New String() {"True", "True", "True"}

        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
        Else
            ' All 32 positions default to 1 (allowed), so positions missing from a short security
            ' string stay allowed.
            For iCnt = 0 To UserSec.Length - 1
                UserSec(iCnt) = CByte("1")
            Next

            sSec = gf_GetSecuritySettings(8, UID, CType(Session("cnGlobal"), OleDb.OleDbConnection), True, False)

            ' Empty fields ("||") become "|1|". Replace does not rescan what it just inserted, so
            ' a run like "|||" needs more than one pass: "|||" becomes "|1||" and then "|1|1|".
            ' Three passes are applied.
            sSec = sSec.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' A leading pipe means the string is wrapped in pipes, and Mid drops both the first
            ' and last characters. For example, "|0|1|1|" (length 7) becomes "0|1|1".
            If Left(sSec, 1) = "|" Then sSec = Mid(sSec, 2, sSec.Length - 2)

            ' Each field is taken as one character at even offsets, skipping the separators. For
            ' "0|1|1", offsets 0, 2 and 4 give UserSec(0)=0, UserSec(1)=1 and UserSec(2)=1. A
            ' non-digit character fails CByte and leaves that position at 1. An index past 31 also
            ' fails silently.
            For iCnt = 0 To CShort(Len(Trim(sSec)) - 1) Step 2
                Try
                    UserSec(iCt) = CByte("1")
                Catch
                End Try
                Try
                    UserSec(iCt) = CByte(sSec.Substring(iCnt, 1))
                Catch
                End Try
                iCt += 1
            Next

            ' Parsed values take effect only when global security is on. Otherwise every flag
            ' keeps its default.
            If Session("gb_SecurityOn") = True Then
                If UserSec(0) = CByte(0) Then Session("giAllowToUseTCPC") = False

                If UserSec(1) = CByte(0) Then Session("giTEAllowUpdatePC") = False

                If UserSec(2) = CByte(0) Then Session("giTEAllowDeletePC") = False
                If UserSec(3) = CByte(0) Then Session("giTEAllowAddNewPC") = False
                If UserSec(4) = CByte(0) Then Session("giTERUDNUrTEs") = False
                If UserSec(6) = CByte(0) Then Session("giAllowToApproveTEs") = False

                If UserSec(7) = CByte(0) Then Session("giAllowBN_NBPC") = False
                If UserSec(9) = CByte(0) Then Session("giTEAccesTopEvalPC") = False
                If UserSec(10) = CByte(0) Then Session("giTEAllowPrintPC") = False
                If UserSec(12) = CByte(0) Then Session("giTEAdjustDateBeyondSystemSettingsPC") = False
                If UserSec(13) = CByte(0) Then Session("gi_TEAllowBilledEditPC") = False
                If UserSec(14) = CByte(0) Then Session("giTEAllowMemoPC") = False

                If UserSec(15) = CByte(0) Then Session("gi_TEShowBill_CostRatesPC") = False

                If UserSec(16) = CByte(0) Then Session("gi_TEAllowPostedEditPC") = False
                If UserSec(17) = CByte(0) Then Session("gi_TEAllowDescriptionEditPC") = False 'New
                If UserSec(18) = CByte(0) Then Session("gi_TEAllow_RUD_EmpMNGR") = False
                If UserSec(19) = CByte(0) Then Session("gi_TEAllow_OTPC") = False 'New
                If UserSec(21) = CByte(0) Then Session("gi_TEAllowApproveOwnTime") = False

                If UserSec(23) = CByte(0) Then Me.ViewState("gi_TEShowWUDPC") = False
                ' This position is inverted compared with the others: a value of 1 hides cost
                ' rates, while 0 leaves them shown.
                If UserSec(26) = CByte(1) Then Me.ViewState("gi_TEHideCostRates") = True
                If UserSec(27) = CByte(0) Then Me.ViewState("gi_TEShowClassification") = False

                ' The three "Other" access flags are stored as a string array in view state, and
                ' each is set to the text "False" rather than a Boolean.
                If UserSec(28) = CByte(0) Then Me.ViewState("gi_TEAllowAccessToOther1Other2Other3")(0) = "False"
                If UserSec(29) = CByte(0) Then Me.ViewState("gi_TEAllowAccessToOther1Other2Other3")(1) = "False"
                If UserSec(30) = CByte(0) Then Me.ViewState("gi_TEAllowAccessToOther1Other2Other3")(2) = "False"

                ' Read access to time entries needs both the time card use permission and the main
                ' time card security flag.
                If Session("giAllowToUseTCPC") = False Or Session("MainSecurity_TC") = False Then Session("TEAllowReadPC") = False

            End If

            '************************************************

            '   TimeCard REPORTS SECURITY AREA

            '************************************************
            For iCnt = 0 To RepUserSec.Length - 1
                ' Report permissions use a separate five-position array, read from security area
                ' 31 with the same parsing rules.
                RepUserSec(iCnt) = CByte("1")
            Next

            sSec = gf_GetSecuritySettings(31, UID, CType(Session("cnGlobal"), OleDb.OleDbConnection), True, False)

            sSec = sSec.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            If Left(sSec, 1) = "|" Then sSec = Mid(sSec, 2, sSec.Length - 2)

            ' iCt is reset here because the first parsing loop left it advanced past the time card
            ' fields.
            iCt = CShort(0)
            For iCnt = 0 To CShort(Len(Trim(sSec)) - 1) Step 2
                Try
                    RepUserSec(iCt) = CByte("1")
                Catch
                End Try
                Try
                    RepUserSec(iCt) = CByte(sSec.Substring(iCnt, 1))
                Catch
                End Try
                iCt += 1
            Next

            ' Either of the first two report positions being 0 clears project control. Nothing in
            ' this routine sets it back to True, and this part runs whether or not global security
            ' is on.
            If RepUserSec(0) = CByte(0) Then Session("gi_AllowProjectControl") = False
            '************************************************

            '   TimeCard SYSTEM SECURITY AREA

            '************************************************

            If RepUserSec(1) = CByte(0) Then Session("gi_AllowProjectControl") = False

        End If

    End Sub
    ''' <summary>
    ''' Loads expense log permissions for UID with the same defaults-then-restrict pattern, reading
    ''' security area 10 into 32 positions. The supervisor account keeps the defaults.
    ''' </summary>
    Private Function fp_GetExpenseLogUserSecurity(ByVal UID As String) As Boolean
        Dim iCnt As Short
        Dim sSec As String
        Dim iCt As Short
        Dim UserSec(31) As Byte
        Session("giAllowToUseELPC") = True
        Session("giELAllowUpdatePC") = True
        Session("giELAllowDeletePC") = True
        Session("giELReadAllEmpData") = True
        Session("giELAccesTopEvalPC") = True
        Session("giELAllowPrintPC") = True
        Session("giELAccesBillColPC") = True
        Session("giELAllowRembPC") = True
        Session("giELAllowMarkPaidPC") = True
        Session("giELAllowPostPC") = True
        Session("giELAllowMemoPC") = True
        Session("gi_ELAllowBilledEditPC") = True
        Session("gi_ELAllowPostedEditPC") = True
        Session("giELAllowAddNewPC") = True
        ' The adjust-date and post-when-manager permissions start False, unlike the others. They
        ' become True only when security is on and their positions are nonzero.
        Session("giELAllowAdjustDatePC") = False
        Session("giELPostWhenEmpIsMgrPC") = False

        Session("gi_ELAllowDescriptionEditPC") = True
        Session("gi_ELAllow_RUD_EmpMNGR") = True
        Session("gi_ELAllowApproveOwnTime") = True
        Session("ELAllowReadPC") = True

        Me.ViewState("gi_ELShowClassification") = True
        Me.ViewState("gi_ELShowMarkupPC") = True
        Me.ViewState("gi_ELShowChargeAmountPC") = True
        Me.ViewState("gi_ELShowCostPC") = True
        Me.ViewState("gi_ELShowCostAmount") = True
        Me.ViewState("gi_ELAllowAccessToOther1Other2Other3") = New String() {"True", "True", "True"}

        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
        Else

            For iCnt = 0 To UserSec.Length - 1
                UserSec(iCnt) = CByte("1")
            Next

            sSec = gf_GetSecuritySettings(10, UID, CType(Session("cnGlobal"), OleDb.OleDbConnection), True, False)

            sSec = sSec.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            If Left(sSec, 1) = "|" Then sSec = Mid(sSec, 2, sSec.Length - 2)

            ' iCt is a fresh local starting at 0. The fields are parsed exactly as in the time
            ' card routine: one character per field at even offsets, with failures leaving 1.
            For iCnt = 0 To CShort(Len(Trim(sSec)) - 1) Step 2
                Try
                    UserSec(iCt) = CByte("1")
                Catch ex As Exception
                End Try
                Try
                    UserSec(iCt) = CByte(sSec.Substring(iCnt, 1))
                Catch ex As Exception
                End Try
                iCt += 1
            Next

            If Session("gb_SecurityOn") = True Then
                If UserSec(0) = CByte(0) Then Session("giAllowToUseELPC") = False

                If UserSec(1) = CByte(0) Then Session("giELAllowUpdatePC") = False

                If UserSec(2) = CByte(0) Then Session("giELAllowDeletePC") = False
                If UserSec(3) = CByte(0) Then Session("giELAllowAddNewPC") = False
                If UserSec(4) = CByte(0) Then Session("giELReadAllEmpData") = False
                ' Position 5 sets the post-when-manager flag both ways, so with security on, a
                ' missing field (parsed as 1) grants it.
                If UserSec(5) = CByte(0) Then Session("giELPostWhenEmpIsMgrPC") = False Else Session("giELPostWhenEmpIsMgrPC") = True
                If UserSec(6) = CByte(0) Then Session("giELAllowPostPC") = False
                If UserSec(7) = CByte(0) Then Session("giELAccesBillColPC") = False
                If UserSec(9) = CByte(0) Then Session("giELAllowRembPC") = False
                If UserSec(10) = CByte(0) Then Session("giELAllowMarkPaidPC") = False
                If UserSec(12) = CByte(0) Then Session("giELAccesTopEvalPC") = False
                ' Position 13 likewise sets the adjust-date permission explicitly in both
                ' directions.
                If UserSec(13) = CByte(0) Then
                    Session("giELAllowAdjustDatePC") = False
                Else
                    Session("giELAllowAdjustDatePC") = True
                End If

                If UserSec(14) = CByte(0) Then Session("gi_ELAllowBilledEditPC") = False
                If UserSec(15) = CByte(0) Then Session("gi_ELAllowPostedEditPC") = False
                If UserSec(16) = CByte(0) Then Session("giELAllowMemoPC") = False
                If UserSec(17) = CByte(0) Then Session("giELAllowPrintPC") = False
                If UserSec(18) = CByte(0) Then Session("gi_ELAllowDescriptionEditPC") = False               'New
                If UserSec(19) = CByte(0) Then Session("gi_ELAllow_RUD_EmpMNGR") = False                    'New
                If UserSec(21) = CByte(0) Then Session("gi_ELAllowApproveOwnTime") = False                  'New
                If UserSec(23) = CByte(0) Then Me.ViewState("gi_ELShowMarkupPC") = False                    'New
                If UserSec(24) = CByte(0) Then Me.ViewState("gi_ELShowChargeAmountPC") = False              'New
                If UserSec(25) = CByte(0) Then Me.ViewState("gi_ELShowCostAmount") = False                  'New
                If UserSec(26) = CByte(0) Then Me.ViewState("gi_ELShowCostPC") = False                      'New
                If UserSec(27) = CByte(0) Then Me.ViewState("gi_ELShowClassification") = False              'New
                ' These expense log "Other" access entries are also stored as "True"/"False"
                ' strings in a view state array.
                If UserSec(28) = CByte(0) Then Me.ViewState("gi_ELAllowAccessToOther1Other2Other3")(0) = "False"
                If UserSec(29) = CByte(0) Then Me.ViewState("gi_ELAllowAccessToOther1Other2Other3")(1) = "False"
                If UserSec(30) = CByte(0) Then Me.ViewState("gi_ELAllowAccessToOther1Other2Other3")(2) = "False"

                ' Read access to expense entries needs both the expense log use permission and the
                ' main expense log security flag.
                If Session("giAllowToUseELPC") = False Or Session("MainSecurity_EL") = False Then Session("ELAllowReadPC") = False
            End If
        End If

    End Function
End Class
