' Lets a user change the write-up/write-down multiplier (the WUD column) on posted, billable time
' entries for one project, batch and date range, all read from session keys set elsewhere. On
' first load the page fills the view-by combo and its autocomplete list, loads the entries into
' grdWUD, caches that table in Session("BR_WUDTimeEntries") and shows the amounts before and after
' the change. Refresh and sort filter the cached table in memory by an employee, activity or group
' range. An update writes a new WUD either to all checked rows at once or to one row whose amount
' was edited. After every write the grid is reloaded from the database before the service, tax and
' write-up totals are recomputed, because those totals read the freshly bound grid.
Imports System.Web.UI.WebControls

Public Class EditWUD
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The session counts as expired unless Session("ID") equals the current SessionID. In that
        ' case the expiry message is written and Response.End stops the request, so none of the
        ' session-dependent code below runs.
        If Not Session("ID") = Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' Client variables are registered on postbacks too. Everything else below is first-load
        ' setup; later requests work from the bound controls and the session cache.
        gp_AddGlobalClientVar(Page)
        If Not IsPostBack Then
            ' Order matters here. fp_FillDD branches on cmbViewBy.SelectedIndex, so the combo is
            ' filled first. fp_FillCalcServiceAmt and funGetTotalWUD read the grid, so
            ' fp_FloodTimeEntryGrid must bind it before they run.
            fp_FillViewByCombo()
            fp_FillDD()
            fp_AddControlAttributes()
            fp_FloodTimeEntryGrid()
            fp_FillCalcServiceAmt()
            ' funGetTotalWUD also overwrites the footer Total that fp_FillCalcServiceAmt wrote
            ' just above, so the footer ends up holding the plain sum of the row amounts.
            lblTotalWUD.Text = FormatCurrency(funGetTotalWUD(), CInt(Session("No_Decimals")))
            fp_ImplementCustomLabels()
            fp_ImplementSecurity()

            lblFrom.Text = CStr(Session("BR_WUDDateFrom"))
            lblTo.Text = CStr(Session("BR_WUDDateTo"))

            ' The stored project ID is HTML-decoded and its single quotes are doubled before it
            ' goes into the SQL literal. lblProject below shows the raw session value.
            lblProjectName.Text = gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID='" & Replace(Server.HtmlDecode(CStr(Session("BR_TEDProjectID"))), "'", "''") & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection))
            lblProject.Text = Session("BR_TEDProjectID")
        End If
    End Sub

    ''' <summary>
    ''' Re-filters the cached entries by the current view and ID range. funGetTotalWUD is called
    ''' only for its side effect of rewriting the footer Total from the rebound rows; its return
    ''' value is not shown.
    ''' </summary>
    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        fp_FilterTEntryGrid()
        funGetTotalWUD()
    End Sub

    ''' <summary>
    ''' The link controls reuse the image-button handlers. Those handlers never read their
    ''' arguments, so Nothing is passed.
    ''' </summary>
    Private Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        cmdRefresh_Click(Nothing, Nothing)
    End Sub

    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        fp_UpdateWUDField()
    End Sub

    Private Sub grdWUD_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdWUD.ItemDataBound
        ' The header's select-all box gets a client handler that passes its own client ID, the row
        ' checkbox ID chkSelect and the grid ID to selectAllChk.
        If (e.Item.ItemType = ListItemType.Header) AndAlso (Not (e.Item.FindControl("chkSelectAll")) Is Nothing) Then
            CType(e.Item.FindControl("chkSelectAll"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" & CType(e.Item.FindControl("chkSelectAll"), CheckBox).ClientID & "','chkSelect','grdWUD',3)")
        End If
        ' Each item other than the header and footer is expected to contain txtAmount. Its bound
        ' text is converted from US number form to the user's decimal form, and every keystroke
        ' passes the value through currencyValidate.
        If Not ((e.Item.ItemType = ListItemType.Header) Or (e.Item.ItemType = ListItemType.Footer)) Then
            CType(e.Item.FindControl("txtAmount"), TextBox).Text = gf_ConvertUSNumToGlobalDecimal(CType(e.Item.FindControl("txtAmount"), TextBox).Text)
            CType(e.Item.FindControl("txtAmount"), TextBox).Attributes.Add("onkeyup", "javascript:document.getElementById('" & CType(e.Item.FindControl("txtAmount"), TextBox).ClientID & "').value = currencyValidate( this.value);")
        End If
    End Sub

    ''' <summary>
    ''' Handles an edit to one row's amount. Cell 11 holds the amount as bound and txtAmount holds
    ''' the user's value. Both are converted the same way before comparing, so only a real change
    ''' leads to a write.
    ''' </summary>
    Private Sub grdWUD_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdWUD.SelectedIndexChanged
        If grdWUD.SelectedItem IsNot Nothing Then
            ' Any conversion or database failure inside this block ends the handler, leaving the
            ' grid and totals as they were.
            Try
                If Not gf_ConvertUSNumToGlobalDecimal(grdWUD.SelectedItem.Cells(11).Text) = gf_ConvertUSNumToGlobalDecimal(CType(grdWUD.SelectedItem.FindControl("txtAmount"), TextBox).Text) Then
                    Dim pTotalAmount As Double
                    Dim pEnteredAmount As Double
                    Dim vEntryDate As String = grdWUD.SelectedItem.Cells(2).Text
                    ' Entries dated on or before gs_ClosingDate are locked. The write goes ahead
                    ' only when no closing date is set or the entry date is later than it.
                    If Not ((Session("gs_ClosingDate").ToString.Trim = "") OrElse CDate(vEntryDate) > CDate(Session("gs_ClosingDate"))) Then
                        Exit Sub
                    End If
                    Dim vTimeEntryID As String = grdWUD.SelectedItem.Cells(1).Text.Trim()
                    pEnteredAmount = CDbl(gf_ConvertUSNumToGlobalDecimal(CType(grdWUD.SelectedItem.FindControl("txtAmount"), TextBox).Text))
                    pTotalAmount = 0
                    ' WUD is stored as a multiplier of the base amount, so the typed amount
                    ' divided by the product of cells 8 and 6 gives the new multiplier. For
                    ' example, 150 typed against 10 × 10 stores 1.5, which the grid query then
                    ' shows as 50 in its WUD column.
                    pTotalAmount = pEnteredAmount / (CDbl(grdWUD.SelectedItem.Cells(8).Text) * CDbl(grdWUD.SelectedItem.Cells(6).Text))
                    If vTimeEntryID <> "" Then
                        Dim vPercentageEntered As Double = pTotalAmount
                        ' The multiplier goes through gf_ConvertNumToUSDecimal because CStr alone
                        ' would use the current culture's decimal separator inside the SQL text.
                        Dim vSQLstr As String = "UPDATE TimeEntry SET WUD=" & gf_ConvertNumToUSDecimal(CStr(vPercentageEntered)) & ", LastUpdated="
                        ' The SQL branch quotes the date and passes TEID as a quoted '{guid}'
                        ' string. The other branch uses # date delimiters and the {guid {...}}
                        ' form. In both branches LastUpdated is stamped in UTC.
                        If Session("gs_DataProvider") = "SQL" Then
                            vSQLstr += "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "' "
                            vSQLstr += "WHERE TEID = '{" & vTimeEntryID & "}';"
                        Else
                            vSQLstr += "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                            vSQLstr += "WHERE TEID = {guid {" & vTimeEntryID & "}};"
                        End If
                        gf_ExecuteQuery(CType(Session("CnGlobal"), OleDb.OleDbConnection), vSQLstr)
                    End If
                    ' After the write the grid is rebound from the database. Passing False keeps
                    ' lblAmountBeforeChange at its first-load value, while the footer and the
                    ' after-change label move.
                    fp_FloodTimeEntryGrid()
                    fp_FillCalcServiceAmt(False)
                    lblTotalWUD.Text = FormatCurrency(funGetTotalWUD(), CInt(Session("No_Decimals")))
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        cmdUpdate_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The three print links differ only in the report name they hand to gp_OpenReport; the flags
    ''' are the same.
    ''' </summary>
    Private Sub lnkPrintWUD1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintWUD1.Click
        gp_OpenReport("Write Up Write Down by Project", Session, Page, True, False)
    End Sub

    Private Sub lnkPrintWUD2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintWUD2.Click
        gp_OpenReport("Write Up Write Down by Employee (Summary)", Session, Page, True, False)
    End Sub

    Private Sub lnkPrintWUD3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintWUD3.Click
        gp_OpenReport("Write Up Write Down by Employee (Details)", Session, Page, True, False)
    End Sub

    ''' <summary>
    ''' Clears the session keys this page reads for its project, date range and cached entries. It
    ''' then registers a script that calls LogoutNavigator(true).
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Session("BR_TEDProjectID") = Nothing
        Session("BR_WUDDateFrom") = Nothing
        Session("BR_WUDDateTo") = Nothing
        Session("BR_WUDTimeEntries") = Nothing
        MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(EditWUD), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
    End Sub

    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        cmdClose_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Clicking the same column again flips the direction, and a new column starts at ascending.
    ''' For example, clicking TEDate twice gives "TEDate ASC" then "TEDate DESC", and then ProjectID
    ''' gives "ProjectID ASC". The sort is applied to the cached, filtered view rather than to a new
    ''' query.
    ''' </summary>
    Private Sub grdWUD_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdWUD.SortCommand
        Dim pSort As String = String.Empty
        If (Session("WUDLastSortField") = e.SortExpression.ToString()) Then
            If (Session("WUDLastSortOrder") = "ASC") Then
                pSort = e.SortExpression.ToString() & " " & "DESC"
                Session("WUDLastSortOrder") = "DESC"
            Else
                pSort = e.SortExpression.ToString() & " " & "ASC"
                Session("WUDLastSortOrder") = "ASC"
            End If
        Else
            pSort = e.SortExpression.ToString() & " " & "ASC"
            Session("WUDLastSortOrder") = "ASC"
        End If
        Session("WUDLastSortField") = e.SortExpression.ToString()
        fp_FilterTEntryGrid(pSort)
    End Sub

#Region " Private Subroutines "
    ''' <summary>
    ''' The four items must stay in this order, because fp_FillDD and fp_FilterTEntryGrid switch on
    ''' these indices: 0 employee, 1 employee group, 2 activity, 3 activity group. Their text comes
    ''' from the customisable labels in session.
    ''' </summary>
    Private Sub fp_FillViewByCombo()
        cmbViewBy.Items.Clear()
        cmbViewBy.Items.Add(Session("gs_Employee_CusLabels_0").ToString())
        cmbViewBy.Items.Add(Session("gs_Employee_CusLabels_0").ToString & " Group")
        cmbViewBy.Items.Add(Session("Activity_CustomLabel").ToString())
        cmbViewBy.Items.Add(Session("Activity_CustomLabel").ToString & " Group")
    End Sub

    ''' <summary>
    ''' Grid columns 3 to 5 are renamed by position, so these labels depend on the grid's column
    ''' order.
    ''' </summary>
    Private Sub fp_ImplementCustomLabels()
        lblProjectLabel.Text = Session("gs_Project_CusLabels_0").ToString() & " ID:"
        lblProjectNameLabel.Text = Session("gs_Project_CusLabels_0").ToString() & " Name:"
        grdWUD.Columns(3).HeaderText = Session("gs_Project_CusLabels_0").ToString() & " ID"
        grdWUD.Columns(4).HeaderText = Session("gs_Employee_CusLabels_0").ToString() & " ID"
        grdWUD.Columns(5).HeaderText = Session("Activity_CustomLabel").ToString() & " ID"
    End Sub

    ''' <summary>
    ''' Builds the list behind the ID autocomplete and list popups for the current view and stores
    ''' it in Session("EditWUDTableAjax"), the key the text boxes' GetItems handlers name. Each row
    ''' is one string, with ID and name parts joined by " |. ". The employee and activity views
    ''' offer only IDs found in this batch's entries for the project and dates, while the group
    ''' views list every active group.
    ''' </summary>
    Private Sub fp_FillDD()
        Dim dtData As DataTable
        Dim vSQLstr As String
        Dim vBRID As String = CStr(Session("BR_SessionGUID"))
        Dim vProjectID As String = Replace(Server.HtmlDecode(CStr(Session("BR_TEDProjectID"))), "'", "''")
        Dim vDateFrom As String = CStr(Session("BR_WUDDateFrom"))
        Dim vDateTo As String = CStr(Session("BR_WUDDateTo"))
        Dim vMaxLen, vTxtBx As Integer
        vSQLstr = ""
        Try
            ' With no selection (index -1) no case matches: vSQLstr stays empty and both popup
            ' links get zero for their txtBx and ReqObj values.
            Select Case cmbViewBy.SelectedIndex
                Case 0
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ' The SQL branch wraps the names in coalesce because + with a NULL part
                        ' yields NULL, which would blank the whole entry whenever a name is
                        ' missing.
                        vSQLstr = "SELECT Distinct(TimeEntry.EmployeeID) + ' |. ' + coalesce(Employee.EmpFName,'') + ' |. ' + coalesce(Employee.EmpLName,'') AS ID  "
                    Else
                        vSQLstr = "SELECT Distinct(TimeEntry.EmployeeID) & "" |. "" & Employee.EmpFName & "" |. "" &  Employee.EmpLName  AS ID "
                    End If
                    ' Uses the same batch filter as the grid query: status 'L', the session batch
                    ' GUID, this project, posted and billable flags equal to -1, and TEDate inside
                    ' the range. The join to Employee supplies the names.
                    vSQLstr += "FROM TimeEntry , Employee WHERE (TEBillStatus='L' AND " & _
                                            " BRID = " & _
                                            gf_AppendSQLInsertString(vBRID, "GUID", UCase(Session("gs_DataProvider")))

                    vSQLstr += ") AND " & _
                                "ProjectID='" & vProjectID & "' AND TEPosted=-1 AND TEBill=-1 AND "

                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        vSQLstr += "((TimeEntry.TEDate) BETWEEN " & _
                                            "'" & MakeUSDATE(CDate(vDateFrom), False) & "'" & _
                                        " And " & _
                                            "'" & MakeUSDATE(CDate(vDateTo), False) & "') " & _
                                  " AND TimeEntry.EmployeeID = Employee.EmployeeID"

                    Else

                        vSQLstr += "((TimeEntry.TEDate) BETWEEN " & _
                                            "#" & MakeUSDATE(CDate(vDateFrom), False) & "#" & _
                                        " And " & _
                                            "#" & MakeUSDATE(CDate(vDateTo), False) & "#) " & _
                                " AND TimeEntry.EmployeeID = Employee.EmployeeID"
                    End If
                    vSQLstr += ";"
                    ' vMaxLen and vTxtBx are used only as the txtBx and ReqObj values in the list
                    ' popup's URL; each view passes its own pair.
                    vMaxLen = 32    'Employee
                    vTxtBx = 0
                Case 1
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        vSQLstr = "SELECT  EGID, EGID + ' |. ' + coalesce(EGName,'')  AS ID "
                    Else
                        vSQLstr = "SELECT EGID, EGID & "" |. "" & EGName  AS ID "
                    End If
                    ' The group views are not limited to the batch. Any group whose IsInActive is
                    ' null or not -1 is offered.
                    vSQLstr += " FROM EmployeeGroup WHERE IsInActive IS NULL OR IsInActive<>-1;"
                    vMaxLen = 27    'Employee Group
                    vTxtBx = 0
                Case 2
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        vSQLstr = "SELECT Distinct(TimeEntry.ActivityID) + ' |. ' + coalesce(Activity.ActivityDescription,'') + ' |. ' + CAST(Activity.ActivityBillable AS nvarchar) AS ID "
                    Else
                        vSQLstr = "SELECT Distinct(TimeEntry.ActivityID) & "" |. "" & Activity.ActivityDescription & "" |. "" & Activity.ActivityBillable AS ID "
                    End If

                    vSQLstr += "FROM TimeEntry , Activity WHERE (TEBillStatus='L' AND " & _
                                            " BRID = " & _
                                            gf_AppendSQLInsertString(vBRID, "GUID", UCase(Session("gs_DataProvider")))

                    vSQLstr += ") AND " & _
                                "ProjectID='" & vProjectID & "' AND TEPosted=-1 AND TEBill=-1 AND "

                    If UCase(Session("gs_DataProvider")) = "SQL" Then

                        vSQLstr += "((TimeEntry.TEDate) BETWEEN " & _
                                           "'" & MakeUSDATE(CDate(vDateFrom), False) & "'" & _
                                        " And " & _
                                            "'" & MakeUSDATE(CDate(vDateTo), False) & "') " & _
                                  " AND TimeEntry.ActivityID = Activity.ActivityID"

                    Else

                        vSQLstr += "((TimeEntry.TEDate) BETWEEN " & _
                                           "#" & MakeUSDATE(CDate(vDateFrom), False) & "#" & _
                                        " And " & _
                                            "#" & MakeUSDATE(CDate(vDateTo), False) & "#) " & _
                                " AND TimeEntry.ActivityID = Activity.ActivityID"
                    End If
                    vSQLstr += ";"
                    vMaxLen = 33    'Activity
                    vTxtBx = 1
                Case 3
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        vSQLstr = "SELECT  AGID, AGID + ' |. ' + coalesce(AGDesc,'')  as ID "
                    Else
                        vSQLstr = "SELECT AGID, AGID & "" |. "" & AGDesc  as ID "
                    End If
                    vSQLstr += " FROM ActivityGroup WHERE IsInActive IS NULL OR IsInActive<>-1;"
                    vMaxLen = 7     'Activity Group
                    vTxtBx = 0
            End Select

            ' Both links open the same named window, so a second click reuses it. They differ only
            ' in reqtextbxName, which names txtIDFrom or txtIDTo.
            lnkListIDFrom.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" & vMaxLen & "&ReqObj=" & vTxtBx & "&reqtextbxName=txtIDFrom&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            lnkListIDTo.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" & vMaxLen & "&ReqObj=" & vTxtBx & "&reqtextbxName=txtIDTo&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            ' Get table data
            dtData = gf_GetDataTable(CType(Session("CnGlobal"), OleDb.OleDbConnection),
                vSQLstr, 1, 10,
                Session("MaximumRecords"), True)

            ' If building or running the query fails, this assignment is skipped and the previous
            ' session list stays in place.
            Session("EditWUDTableAjax") = dtData
        Catch
        Finally
        End Try
    End Sub

    Private Sub fp_AddControlAttributes()
        ' Each keystroke clears the box if it contains '[' and then asks GetItems for matches from
        ' the EditWUDTableAjax session list. Browser autocomplete is switched off, leaving
        ' lstMatch as the only suggestion list, and lstMatch is hidden on blur.
        txtIDFrom.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'EditWUDTableAjax',false);")
        txtIDFrom.Attributes.Add("autocomplete", "off")
        txtIDFrom.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtIDFrom')")

        txtIDTo.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'EditWUDTableAjax',false);")
        txtIDTo.Attributes.Add("autocomplete", "off")
        txtIDTo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtIDTo')")

        txtWUDPercentage.Attributes.Add("onkeyup", "javascript:document.getElementById('txtWUDPercentage').value = currencyValidate( this.value);")
    End Sub

    ''' <summary>
    ''' Loads this project's posted, billable entries for the batch and date range into grdWUD. The
    ''' table is also cached in Session("BR_WUDTimeEntries"), which fp_FilterTEntryGrid and
    ''' fp_UpdateWUDField read.
    ''' </summary>
    Private Sub fp_FloodTimeEntryGrid()
        Dim vSQLstr As String = ""
        Dim vRegionalDateFrom, vRegionalDateTo As String
        Dim vFrmtAmt As String

        vRegionalDateFrom = ""
        vRegionalDateTo = ""

        Dim dtData As New DataTable

        Try
            ' The session dates go through FormatDateTime and back through CDate before
            ' MakeUSDATE, so the literals are built from DateTime values rather than from the
            ' session's raw text.
            vRegionalDateFrom = FormatDateTime(CDate(Session("BR_WUDDateFrom")), DateFormat.GeneralDate)
            vRegionalDateTo = FormatDateTime(CDate(Session("BR_WUDDateTo")), DateFormat.GeneralDate)

            vSQLstr = "SELECT TEID, TEDate , ProjectID, EmployeeID, ActivityID, TEHours,  "
            vSQLstr += " TEDescription, TEBillRate, TEBillStatus, TEPosted, LastUpdated,  "
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' TEAmount is the base times the multiplier, plus tax on that: rate × hours × WUD
                ' × (1 + (tax1+tax2+tax3)/100). For example, rate 100, 2 hours, WUD 1.1 and taxes
                ' totalling 10 give 220 + 22 = 242. The SQL branch rounds to gs_DecimalPlaces; the
                ' other branch uses FORMAT with the session number format, commas replaced by
                ' dots.
                vSQLstr += "ROUND(CAST(((TEBillRate*TEHours*WUD )+" & _
                            "(TimeEntry.WUD*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ " & _
                            "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)))) AS DECIMAL(14,4))," & gs_DecimalPlaces & ") AS TEAmount "
            Else
                vFrmtAmt = Session("NumberFormat").ToString.Replace(",", ".")
                vSQLstr += "FORMAT(((TEBillRate*TEHours*WUD )+" & _
                            "(TimeEntry.WUD*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ " & _
                            "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)))),'" & vFrmtAmt & "') AS TEAmount "
            End If
            ' The stored multiplier is shown as a signed percentage: 1.1 becomes 10, 1 becomes 0
            ' and 0 becomes -100.
            vSQLstr += ",WUD*100-100 as WUD "
            vSQLstr += " FROM TimeEntry " & _
                    "WHERE (TEBillStatus='L' AND " & _
                            " BRID = " & _
                            gf_AppendSQLInsertString(Session("BR_SessionGUID").ToString, "GUID", UCase(Session("gs_DataProvider"))) & ")AND " & _
                        "ProjectID='" & Replace(Server.HtmlDecode(CStr(Session("BR_TEDProjectID"))).ToString, "'", "''") & "'"
            vSQLstr += " AND TEPosted=-1 AND TEBill=-1 AND "

            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"

                    vSQLstr += "((TimeEntry.TEDate) BETWEEN " & _
                                    "'" & MakeUSDATE(CDate(vRegionalDateFrom), False) & "'" & _
                                " AND " & _
                                    "'" & MakeUSDATE(CDate(vRegionalDateTo), False) & "');"
                Case Else

                    vSQLstr += "((TimeEntry.TEDate) BETWEEN " & _
                                    "#" & MakeUSDATE(CDate(vRegionalDateFrom), False) & "#" & _
                                " AND " & _
                                    "#" & MakeUSDATE(CDate(vRegionalDateTo), False) & "#);"
            End Select

            dtData = gf_GetDataTable2(CType(Session("CnGlobal"), OleDb.OleDbConnection), vSQLstr)

            ' An empty result leaves the grid as it was, and grdWUD.DataSource stays Nothing for
            ' this request, which fp_FillCalcServiceAmt treats as no hours available. PageSize is
            ' set to the row count so every entry shows on one page.
            If Not dtData Is Nothing AndAlso dtData.Rows.Count > 0 Then
                grdWUD.PageSize = dtData.Rows.Count

                grdWUD.DataSource = dtData
                grdWUD.DataBind()
                Session("BR_WUDTimeEntries") = dtData
            End If
        Catch
        Finally
            If dtData IsNot Nothing Then
                dtData.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Computes the batch totals for this project with two scalar queries: the service amount (rate
    ''' × hours × WUD) and the tax on it. It shows their sum. Only Page_Load leaves
    ''' fillOriginalServAmt at True, so lblAmountBeforeChange keeps the first-load figure while
    ''' later calls update only the footer and lblAmountAfterChange.
    ''' </summary>
    Private Sub fp_FillCalcServiceAmt(Optional fillOriginalServAmt As Boolean = True)
        Dim vSQLstr As String = ""
        Dim vServAmt As Double = 0
        Dim vUnbilledAmount As Double = 0
        Dim vUnbilledOTAmount As Double = 0
        Dim vOSAmt, vUnBilledTot, vUnbilledOT As Double
        Dim vUnBilledHours As Double = 0
        Dim vRegionalDateFrom, vRegionalDateTo As String
        vRegionalDateFrom = ""
        vRegionalDateTo = ""
        Dim vWUDServAmt As String = "0", vWriteUpDownUnbilledAmount As String = "0"
        vRegionalDateFrom = FormatDateTime(CDate(Session("BR_WUDDateFrom")), DateFormat.GeneralDate)
        vRegionalDateTo = FormatDateTime(CDate(Session("BR_WUDDateTo")), DateFormat.GeneralDate)
        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                ' The SQL branch rounds each row before summing. The other branch formats each row
                ' with the session number format and sums those values.
                vSQLstr = "SELECT SUM(ROUND(CAST((TimeEntry.WUD*TimeEntry.TEHours*TimeEntry.TEBillRate) AS DECIMAL(14,4))," & gs_DecimalPlaces & ")) "
                vSQLstr += "AS ServiceAmt FROM TimeEntry "
                vSQLstr += "WHERE (((TimeEntry.TEBillStatus)='L' AND BRID = '{" & Session("BR_SessionGUID").ToString & "}') AND ((TimeEntry.TEBill)=-1) AND " & _
                           "((TimeEntry.TEDate) Between '" & MakeUSDATE(CDate(vRegionalDateFrom), False) & "' And '" & MakeUSDATE(CDate(vRegionalDateTo), False) & "') AND "
            Case Else
                Dim vFrmtAmt As String = Session("NumberFormat").ToString.Replace(",", ".")
                vSQLstr = "SELECT SUM(FORMAT((TimeEntry.WUD*TimeEntry.TEHours*TimeEntry.TEBillRate),'" & vFrmtAmt & "')) "
                vSQLstr += "AS ServiceAmt FROM TimeEntry "
                vSQLstr += "WHERE (((TimeEntry.TEBillStatus)='L' AND BRID = {guid {" & Session("BR_SessionGUID").ToString & "}}) AND ((TimeEntry.TEBill)=-1) AND " & _
                           "((TimeEntry.TEDate) Between #" & MakeUSDATE(CDate(vRegionalDateFrom), False) & "# And #" & MakeUSDATE(CDate(vRegionalDateTo), False) & "#) AND "
        End Select
        vSQLstr += " (TimeEntry.ProjectID = '" & Replace(Server.HtmlDecode(CStr(Session("BR_TEDProjectID"))).ToString, "'", "''") & "') "
        vSQLstr += "AND ((TimeEntry.TEPosted)=-1)); "

        vWUDServAmt = gf_ExecuteQueryScalar(vSQLstr, CType(Session("cnGlobal"), OleDb.OleDbConnection))

        ' An empty result is taken as "0" so that the CDbl calls below have a number to convert.
        If vWUDServAmt = "" Then vWUDServAmt = "0"
        ' The tax query repeats the same filter and sums WUD × hours × rate ×
        ' (tax1+tax2+tax3)/100. For example, 220 with taxes totalling 10 gives 22; this sum is not
        ' rounded in either branch.
        vSQLstr = "SELECT SUM(TimeEntry.WUD*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
        vSQLstr += "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100))) AS AmtBillable FROM TimeEntry "
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            vSQLstr += "WHERE (((TimeEntry.TEBillStatus)='L' AND BRID = '{" & Session("BR_SessionGUID").ToString & "}') AND ((TimeEntry.TEBill)=-1) AND " & _
                        "((TimeEntry.TEDate) Between '" & MakeUSDATE(CDate(vRegionalDateFrom), False) & "' And '" & MakeUSDATE(CDate(vRegionalDateTo), False) & "') AND "
        Else
            vSQLstr += "WHERE (((TimeEntry.TEBillStatus)='L' AND BRID = {guid {" & Session("BR_SessionGUID").ToString & "}}) AND ((TimeEntry.TEBill)=-1) AND " & _
                        "((TimeEntry.TEDate) Between #" & MakeUSDATE(CDate(vRegionalDateFrom), False) & "# And #" & MakeUSDATE(CDate(vRegionalDateTo), False) & "#) AND "
        End If

        vSQLstr += " (TimeEntry.ProjectID = '" & Replace(Server.HtmlDecode(CStr(Session("BR_TEDProjectID"))).ToString, "'", "''") & "') "
        vSQLstr += "AND ((TimeEntry.TEPosted)=-1)); "

        vWriteUpDownUnbilledAmount = gf_ExecuteQueryScalar(vSQLstr, CType(Session("cnGlobal"), OleDb.OleDbConnection))

        If vWriteUpDownUnbilledAmount = "" Then vWriteUpDownUnbilledAmount = "0"

        vOSAmt = CDbl(vWUDServAmt)
        vUnbilledAmount = vOSAmt

        vUnbilledOT = CDbl(vWriteUpDownUnbilledAmount)
        vUnbilledOTAmount = vUnbilledOT

        ' For example, 220 of service plus 22 of tax gives 242. That figure goes to the before
        ' label on first load, to the footer Total and to the after label.
        vUnBilledTot = vOSAmt + vUnbilledOT
        vUnBilledHours = vUnBilledTot
        If fillOriginalServAmt Then
            lblAmountBeforeChange.Text = FormatCurrency(vUnBilledTot, CInt(Session("No_Decimals")))
        End If

        ' DataSource is set only when this request bound rows, so Nothing here means no entries
        ' were found. The footer is reached by counting two rows back from the end of the grid's
        ' inner table. funGetTotalWUD overwrites this Total whenever it runs afterwards.
        If Not grdWUD.DataSource Is Nothing Then
            CType(grdWUD.Controls(0).Controls(grdWUD.Controls(0).Controls.Count - 2).FindControl("Total"), Label).Text = FormatCurrency(vUnBilledTot, CInt(Session("No_Decimals")))
        Else
            Alert.Show("It appears that there are no Hours available for Write-Up or Write-Down", "alert")
        End If
        lblAmountAfterChange.Text = FormatCurrency(vUnBilledHours, CInt(Session("No_Decimals")))
    End Sub

    ''' <summary>
    ''' Returns the net write-up (positive) or write-down (negative) across all rows. For each row
    ''' it takes the part of the amount that comes from the WUD percentage p in cell 10: amount /
    ''' (100 + p) × p. For example, 242 at p = 10 gives 22, and 160 at p = -20 gives -40. It also
    ''' rewrites the footer Total with the plain sum of the row amounts.
    ''' </summary>
    Private Function funGetTotalWUD() As Double
        Dim ItemCount As Integer = grdWUD.Items.Count
        Dim i As Integer
        Dim WUDAddDouble As Double
        Dim WUDTotalDouble As Double = 0
        Dim WUDTotal As Decimal = New Decimal()

        For i = 0 To ItemCount - 1
            ' At p of -100 or less the divisor would be zero or negative, so the whole amount is
            ' counted as negative instead.
            If (((100 + CDbl(grdWUD.Items(i).Cells(10).Text)) <= 0)) Then
                WUDAddDouble = -1 * CDbl(gf_ConvertUSNumToGlobalDecimal(CType(grdWUD.Items(i).FindControl("txtAmount"), TextBox).Text))
            Else
                WUDAddDouble = CDbl(gf_ConvertUSNumToGlobalDecimal(CType(grdWUD.Items(i).FindControl("txtAmount"), TextBox).Text)) / (100 + CDbl(grdWUD.Items(i).Cells(10).Text)) * CDbl(grdWUD.Items(i).Cells(10).Text)
            End If
            ' The per-row share is accumulated in a Decimal, while the raw amounts are summed
            ' separately as a Double for the footer.
            WUDTotal += WUDAddDouble
            WUDTotalDouble += CDbl(gf_ConvertUSNumToGlobalDecimal(CType(grdWUD.Items(i).FindControl("txtAmount"), TextBox).Text))
        Next

        If Not grdWUD.DataSource Is Nothing Then
            CType(grdWUD.Controls(0).Controls(grdWUD.Controls(0).Controls.Count - 2).FindControl("Total"), Label).Text = FormatCurrency(WUDTotalDouble, CInt(Session("No_Decimals")))
        End If

        Return CDbl(WUDTotal)
    End Function

    Protected Function ff_IsNull(ByVal objParam As Object) As Boolean

        'Return false if parameter is null, else return its value
        Try
            If IsDBNull(objParam) = True Then
                Return False
            Else
                Return CType(objParam, Boolean)
            End If
        Catch ex As Exception
            ' Any value that cannot be converted to Boolean, such as the string "abc", also ends
            ' up as False.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' IDs typed for one view do not apply to another, so the range is cleared and the autocomplete
    ''' list is reloaded for the new view.
    ''' </summary>
    Protected Sub cmbViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged
        txtIDFrom.Text = ""
        txtIDTo.Text = ""
        fp_FillDD()
    End Sub

    ''' <summary>
    ''' Filters and sorts the cached BR_WUDTimeEntries table according to the view and the From/To
    ''' boxes, then rebinds grdWUD. Time entries come only from the cache, so rows show their values
    ''' from the last fp_FloodTimeEntryGrid; only the group views query the database, and only for
    ''' group members.
    ''' </summary>
    Private Sub fp_FilterTEntryGrid(Optional ByVal pSort As String = "")
        Dim dvBRTimeEntryData As New DataView(CType(Session("BR_WUDTimeEntries"), DataTable))
        Dim vSQLstr As String = ""
        Dim vFrom As String = ""
        Dim vTo As String = ""
        Dim vRowResult As DataRow
        Dim dtResults As DataTable
        Dim vList As String
        Dim vRowItems As DataRow
        Dim dtItems As DataTable
        Dim vListItems As String

        Try
            vFrom = txtIDFrom.Text.Trim()
            vTo = txtIDTo.Text.Trim()
            Select Case cmbViewBy.SelectedIndex
                Case 0
                    ' For single IDs the bounds are swapped when To is not greater than From, so
                    ' either order works. For example, From E200 and To E100 filters E100 through
                    ' E200. If both boxes are empty, only rows with an empty ID remain.
                    If vTo > vFrom Then
                        dvBRTimeEntryData.RowFilter = "EmployeeID >='" & Replace(vFrom, "'", "''") & "' AND EmployeeID <='" & Replace(vTo, "'", "''") & "'"
                    Else
                        dvBRTimeEntryData.RowFilter = "EmployeeID <='" & Replace(vFrom, "'", "''") & "' AND EmployeeID >='" & Replace(vTo, "'", "''") & "'"
                    End If
                    dvBRTimeEntryData.Sort = "EmployeeID"
                Case 1
                    ' For a group range, the member IDs of every group whose ID lies between From
                    ' and To are fetched. MAX with GROUP BY on the same column simply yields each
                    ' ID once.
                    vSQLstr = "SELECT MAX([EmployeeGroupDetail].[EmployeeID]) "
                    vSQLstr = vSQLstr & " FROM EmployeeGroup INNER JOIN EmployeeGroupDetail ON [EmployeeGroup].[EGID]=[EmployeeGroupDetail].[EGID]"
                    vSQLstr = vSQLstr & "  WHERE ((([EmployeeGroup].[EGID]) Between '" & Replace(vFrom, "'", "''") & "' And '" & Replace(vTo, "'", "''") & "'))GROUP BY [EmployeeGroupDetail].[EmployeeID];"

                    dtResults = gf_GetDataTable2(CType(Session("cnGlobal"), OleDb.OleDbConnection), vSQLstr)

                    vList = ""
                    For Each vRowResult In dtResults.Rows
                        ' IDs are joined as a','b',' and the final "','" is cut off, giving a','b
                        ' inside IN ('...'). With no members the filter becomes IN (''), which
                        ' matches only rows with an empty ID.
                        vList += vRowResult(0) & "','"
                    Next

                    If vList <> "" Then
                        vList = vList.Remove(vList.Length - 3, 3)
                    End If
                    dvBRTimeEntryData.RowFilter = "EmployeeID IN ('" & vList & "')"
                    dvBRTimeEntryData.Sort = "EmployeeID"
                Case 2
                    If vTo > vFrom Then
                        dvBRTimeEntryData.RowFilter = "ActivityID >='" & Replace(vFrom, "'", "''") & "' AND ActivityID <='" & Replace(vTo, "'", "''") & "'"
                    Else
                        dvBRTimeEntryData.RowFilter = "ActivityID <='" & Replace(vFrom, "'", "''") & "' AND ActivityID >='" & Replace(vTo, "'", "''") & "'"
                    End If
                    dvBRTimeEntryData.Sort = "ActivityID"
                Case 3
                    vSQLstr = "SELECT MAX([ActivityGroupDetail].[ActivityID]) "
                    vSQLstr = vSQLstr & " FROM ActivityGroup INNER JOIN ActivityGroupDetail ON [ActivityGroup].[AGID]=[ActivityGroupDetail].[AGID]"
                    vSQLstr = vSQLstr & "  WHERE ((([ActivityGroup].[AGID]) BETWEEN '" & Replace(vFrom, "'", "''") & "' AND '" & Replace(vTo, "'", "''") & "'))GROUP BY [ActivityGroupDetail].[ActivityID];"
                    dtItems = gf_GetDataTable2(CType(Session("cnGlobal"), OleDb.OleDbConnection), vSQLstr)

                    vListItems = ""
                    For Each vRowItems In dtItems.Rows
                        vListItems += vRowItems(0) & "','"
                    Next

                    If vListItems <> "" Then
                        vListItems = vListItems.Remove(vListItems.Length - 3, 3)
                    End If
                    dvBRTimeEntryData.RowFilter = "ActivityID IN ('" & vListItems & "')"
                    dvBRTimeEntryData.Sort = "ActivityID"
            End Select

            ' A sort from grdWUD_SortCommand replaces the view's default ordering by ID.
            If Not pSort = "" Then
                dvBRTimeEntryData.Sort = pSort
            End If
            dvBRTimeEntryData.RowStateFilter = DataViewRowState.CurrentRows

            ' Every one of the four cases sets RowFilter, so the rebind is skipped only when no
            ' view is selected. PageSize is kept at 1 or more because an empty view would
            ' otherwise give a page size of zero, which the DataGrid rejects.
            If Not dvBRTimeEntryData Is Nothing AndAlso dvBRTimeEntryData.RowFilter.Count > 0 Then
                grdWUD.PageSize = Math.Max(dvBRTimeEntryData.Count, 1)

                grdWUD.DataSource = dvBRTimeEntryData
                grdWUD.DataBind()
            End If
        Catch
        Finally
            dvBRTimeEntryData.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Applies one write-up/write-down to every checked row. In percentage mode the text is the
    ''' percent itself. In amount mode it becomes a percent of the checked rows' base amount (hours
    ''' × rate from the cached table). That percent is then turned into the stored multiplier, 1 +
    ''' percent/100, floored at 0.
    ''' </summary>
    Private Sub fp_UpdateWUDField()
        Dim bChecked As Boolean
        Dim vPercentage As String
        Dim vAmount As Double = 0
        Dim vTotBillAmt As Decimal
        Dim vEmpRow() As DataRow
        Dim vTotAmount As DataTable
        ' A blank box counts as 0 in amount mode, which gives multiplier 1 (no change). Percentage
        ' mode re-reads the raw text below, so a blank fails IsNumeric there and raises the alert.
        vPercentage = IIf(txtWUDPercentage.Text.Trim() = "", "0", txtWUDPercentage.Text.Trim())
        vTotAmount = CType(Session("BR_WUDTimeEntries"), DataTable)
        Try
            'If radiobutton % is checked
            If rbPercentage.Checked = True Then
                vPercentage = txtWUDPercentage.Text
                If Not IsNumeric(vPercentage) Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(WriteUpPage), "Alert Message", "<script language=Javascript> alert('Write-Up / Write Down % is incorrect'); </script>")
                    Exit Sub
                Else
                    ' A percentage below -100 would make the multiplier negative, so it is
                    ' rejected; exactly -100 gives multiplier 0.
                    If Convert.ToSingle(vPercentage) < -100 Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(WriteUpPage), "Alert Message", "<script language=Javascript> alert('You cannot Write down more than 100%'); </script>")
                        Exit Sub
                    Else
                        vAmount = Convert.ToDouble(vPercentage)
                    End If
                End If
            Else
                If Not IsNumeric(vPercentage) Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(WriteUpPage), "Alert Message", "<script language=Javascript> alert('Write-Up / Write Down Amount is incorrect'); </script>")
                    Exit Sub
                Else
                    vTotBillAmt = 0
                    For cnt As Integer = 0 To grdWUD.Items.Count - 1
                        bChecked = ff_GetTemplateCellValue(cnt, "chkSelect")
                        If bChecked = True Then
                            ' Each checked row is looked up in the cached table by the TEID in
                            ' cell 1 to get its hours and rate. For example, rows of 2 h at 100
                            ' and 3 h at 100 give a base of 500.
                            vEmpRow = vTotAmount.Select("TEID='" & grdWUD.Items(cnt).Cells(1).Text & "'")
                            vTotBillAmt += Convert.ToDecimal(vEmpRow(0).Item("TEHours")) * Convert.ToDecimal(vEmpRow(0).Item("TEBillRate"))
                        End If
                    Next
                    If Not vTotBillAmt <= Decimal.Zero Then
                        ' The amount is expressed as a percent of the base: 50 on a base of 500 is
                        ' 100 / 500 × 50 = 10. With no checked rows or a zero base, the percent
                        ' defaults to 100, which is multiplier 2.
                        vAmount = CDbl(CDec(100) / vTotBillAmt) * Convert.ToDouble(vPercentage)
                    Else
                        vAmount = 100
                    End If
                End If
            End If
        Catch ex As Exception
            Exit Sub
        End Try
        ' Turns the percent into a multiplier: 10 becomes 1.1 and -25 becomes 0.75. Amount mode
        ' has no -100 check, so the floor at 0 applies there. For example, -600 on a base of 500
        ' is -120 and is stored as 0.
        vAmount = vAmount / 100
        vAmount = (vAmount) + 1
        If vAmount < 0 Then
            vAmount = 0
        End If
        Dim sId As New System.Text.StringBuilder()
        Dim i As Integer
        Try
            ' Collects only checked rows dated after the closing date, or all checked rows when no
            ' closing date is set. The SQL branch gets quoted '{guid}' strings and the other
            ' branch bare {guid} values, each followed by a comma.
            For i = 0 To grdWUD.Items.Count - 1
                bChecked = ff_GetTemplateCellValue(i, "chkSelect")
                If bChecked = True Then
                    Dim vEntryDateCurr As String = grdWUD.Items(i).Cells(2).Text
                    If Not ((Session("gs_ClosingDate").ToString.Trim = "") OrElse CDate(vEntryDateCurr) > CDate(Session("gs_ClosingDate"))) Then
                        Continue For
                    End If
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        sId.Append("'{" & grdWUD.Items(i).Cells(1).Text & "}',")
                    Else
                        sId.Append("{" & grdWUD.Items(i).Cells(1).Text & "},")
                    End If

                End If

            Next
            ' The trailing comma is removed, and one UPDATE gives every collected TEID the same
            ' multiplier and a UTC LastUpdated stamp. If nothing was collected, no statement runs,
            ' but the grid and totals are still refreshed below.
            If sId.Length > 0 Then
                sId = sId.Remove(sId.Length - 1, 1)
                Dim vCurrDateTime As String = ""
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    vCurrDateTime = "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                Else
                    vCurrDateTime = "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"
                End If
                gf_ExecuteQuery(CType(Session("CnGlobal"), OleDb.OleDbConnection), "UPDATE TimeEntry SET WUD=" & gf_ConvertNumToUSDecimal(CStr(vAmount)) & ", LastUpdated=" & vCurrDateTime & " WHERE TEID IN (" & sId.ToString & ")")
            End If
        Catch ex As Exception
            Alert.Show("The Write-Up / Write-Down could not be saved.", "alert")
        Finally
            If vTotAmount IsNot Nothing Then
                vTotAmount.Dispose()
            End If
        End Try
        ' This reload runs whether or not the save succeeded, so the grid shows what the database
        ' now holds.
        fp_FloodTimeEntryGrid()
        fp_FillCalcServiceAmt(False)
        lblTotalWUD.Text = FormatCurrency(funGetTotalWUD(), CInt(Session("No_Decimals")))
    End Sub

    ''' <summary>
    ''' Returns the Checked state of the named checkbox in row rowID of grdWUD. When the row has no
    ''' such control, the function ends without a Return and yields False, the Boolean default.
    ''' </summary>
    Private Function ff_GetTemplateCellValue(ByVal rowID As Integer, ByVal controlName As String) As Boolean
        Dim CheckBox1 As CheckBox
        Dim cellValue As String
        If rowID <= 6 Then
            cellValue = "0" & rowID + 3
        Else
            cellValue = CStr((rowID + 3))
        End If

        ' The row's own item: the numbering of the posted IDs (ctl03 for the first row) depends on the runtime.
        CheckBox1 = CType(grdWUD.Items(rowID).FindControl(controlName), CheckBox)
        If Not CheckBox1 Is Nothing Then
            Return CheckBox1.Checked
        End If
    End Function

    ''' <summary>
    ''' Locks editing unless Session("AllowUpdate_BR") is true: the percentage box becomes
    ''' read-only, both update controls are disabled and grid column 13 is hidden. A missing session
    ''' value compares equal to False in Visual Basic, so it also locks the page.
    ''' </summary>
    Protected Sub fp_ImplementSecurity()

        If Session("AllowUpdate_BR") = False Then
            txtWUDPercentage.ReadOnly = True
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            grdWUD.Columns(13).Visible = False
        Else
            txtWUDPercentage.ReadOnly = False
            cmdUpdate.Enabled = True
            lnkUpdate.Enabled = True
            grdWUD.Columns(13).Visible = True
        End If
    End Sub

#End Region
End Class
