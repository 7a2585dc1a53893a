' Lets a user view and maintain the billing schedule rows of one project. A grid lists the
' BillingScheduleDetail rows for the project in txtProj, and an edit panel adds, updates or
' deletes a row. Page_Load stops the response on a stale session or missing permission, then loads
' permission flags into Session. It applies them to the buttons, caches the project list in
' Session for client-side lookup, and binds the grid. Row edits recompute percentages and net bill
' before writing, and each change rebinds the grid and its totals. Session holds the connection
' and flags, and ViewState("action") carries the grid command from gridBS_ItemCommand to
' gridBS_SelectedIndexChanged.
Imports System
Imports System.Convert
Imports System.TypeCode
Imports System.Web
Imports System.Web.Mail
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Globalization.CultureInfo
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.ScriptManager
Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Math

Partial Public Class Billing_BillingSchedule
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the project list built by ff_GetDropDownDataTable. It is Nothing on a new page
    ''' instance until that query succeeds, so a failed query in a fresh request returns Nothing.
    ''' </summary>
    Dim dt As DataTable = Nothing

#Region "Page Events"

    ''' <summary>
    ''' Runs on every request, and the two guards below end the response before any control is
    ''' touched. A first load sets up security, labels, the cached project list and the grid. A
    ''' postback whose event target is "calTotalAmt" recomputes the edit fields on the server.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        'CHECKS THAT THE SESSION IS STILL VALID, IF NOT, SEND TO SESSIONTIMEOUT PAGE
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            ' The session is treated as expired when the ID stored at login differs from the
            ' current ASP.NET session ID.
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        'CHECKS IF THE USER HAS SECURITY OVER THE PAGE OR NOT
        If Session("MainSecurity_BillingSchedule") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' Reset to 0 on every request. The list window opened from lstproj sets it to 1 on the
        ' client, and txtProj's onfocus handler then posts back once.
        HiddenField1.Value = 0
        Call gp_AddGlobalClientVar(Me.Page)

        ' fp_GetBillingSchdUserSecurity must run before fp_ImplementSecurities and
        ' fp_FloodProjectDropDownCombos, because both read the Session flags it writes.
        If Not Page.IsPostBack Then
            'HIDING THE EDIT PANEL BY DEFAULT
            Call fp_HideShowControls("HIDE_EDIT_PANEL")
            gp_FillDateDropdowns(ddMonth, ddDay, ddYear, False)
            Try
                Call fp_GetBillingSchdUserSecurity(CStr(Session("gs_UserID")))

                Call fp_ImplementCustomLabels()
                'implementing security
                Call fp_ImplementSecurities()

                ' The grid page size comes from the selected value of ddRows, converted implicitly
                ' to an Integer.
                gridBS.PageSize = ddRows.SelectedValue

                ' The table is stored under the Session key that the client-side GetItems call
                ' names, so the autocomplete on txtProj has data before the user types.
                fp_FloodProjectDropDownCombos()

                ' Binds whatever txtProj holds. With an empty project the WHERE clause compares
                ' ProjectID to an empty literal.
                Call ff_Bindgrid()

            Catch ex As Exception

            End Try
            ' Placed outside the Try so the edit fields are reset even when setup throws. With an
            ' empty project this leaves Save disabled.
            Call fp_NewEL()
            gp_SetDDmonthDDdayLocation(ddMonth, ddDay)
        Else
            ' postEventSourceID and postEventArgumentID are the Page constants for the
            ' __EVENTTARGET and __EVENTARGUMENT form fields. The argument names the field that
            ' changed, for example "BSDAMOUNT", and no project means no recalculation.
            If Request.Form(postEventSourceID).Equals("calTotalAmt") And txtProj.Text <> "" Then
                ff_CalculateValues(Request.Form(postEventArgumentID))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Takes the projectID of one BillingScheduleDetail row, whichever the database returns first
    ''' since there is no ORDER BY. It makes that the current project, then refills the contract and
    ''' retainer boxes, the grid and the totals.
    ''' </summary>
    Private Sub fp_fillProjectTextbox()
        Dim sParameter As String
        Try
            Dim qsProjID As String
            sParameter = "SELECT TOP 1 projectID FROM BillingScheduleDetail"
            qsProjID = CStr(gf_ExecuteQueryScalar(sParameter, CType(Session("cnGlobal"), OleDbConnection)))
            txtProj.Text = qsProjID.ToString
            Call fp_FillTextBoxes()
            Call ff_Bindgrid()
            Call ff_SummaryTotals()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Loads every schedule row of the trimmed project, ordered by bill number, and then recomputes
    ''' the totals. The LEFT JOIN keeps rows whose TransactionID matches no transaction, and for
    ''' those the invoice columns come back null. If the query throws, the grid keeps its previous
    ''' data and the totals are not recomputed.
    ''' </summary>
    Private Sub ff_Bindgrid()
        Dim dgTable As DataTable
        Dim strSQLstring As String
        Try

            dgTable = New DataTable
            strSQLstring = "SELECT BSDAmount, BSDBillNum, BSDBillSchedAmtPerc, BSDCounter, BSDDate, BSDInclExp, BSDInclExtra, BSDNotes, "
            strSQLstring = strSQLstring & " BSDPercent, BSDRetainerAppliedAmt, BSDRetainerAppliedPerc, BSDStatus, BSShowNotesonInv, calc_BSDNetBill, "
            strSQLstring = strSQLstring & " BillingScheduleDetail.LastUpdated AS LastUpdated, BillingScheduleDetail.ProjectID AS ProjectID, "
            strSQLstring = strSQLstring & " BillingScheduleDetail.TransactionID AS TransactionID, BillingScheduleDetail.TransNumOld AS TransNumOld, "
            strSQLstring = strSQLstring & " TransactionTable.TransactionInvBillAmt AS TransactionInvBillAmt, TransactionTable.TransactionInvNum AS TransactionInvNum "
            strSQLstring = strSQLstring & " FROM BillingScheduleDetail LEFT JOIN TransactionTable ON BillingScheduleDetail.TransactionID = TransactionTable.TransactionID "
            ' Apostrophes are doubled so the project id stays inside the literal, for example
            ' O'Brien becomes 'O''Brien'.
            strSQLstring = strSQLstring & " WHERE BillingScheduleDetail.ProjectID='" & txtProj.Text.Trim.Replace("'", "''") & "' ORDER BY BSDBillNum;"

            dgTable = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), strSQLstring)
            gridBS.DataSource = dgTable
            gridBS.DataBind()

            ff_SummaryTotals()
        Catch objException As Exception
            'Means there is no data
        End Try
        ' Outside the Try, so row colours and the billed-row edit lock are reapplied to whatever
        ' the grid shows, even after a failed load.
        Call fp_SetGridRowColor()
    End Sub

    ''' <summary>
    ''' Turns the Session permission flags into control state. It only disables or hides controls
    ''' and never enables them, so a caller that wants buttons on must enable them before calling
    ''' it.
    ''' </summary>
    Private Sub fp_ImplementSecurities()
        ' CHECKS IF THE USER HAS SECURITY OVER ACCESS BILLING SCHEDULE SCREEN
        If Session("giAllowToUseBS") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If


        If Session("giBSAllowUpdate") = False Then
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
        End If

        If Session("giBSAllowDelete") = False Then
            ' Column 23 of the grid is hidden when deleting is not allowed.
            gridBS.Columns(23).Visible = False
        End If

        If Session("giBSAllowAddNew") = False Then
            cmdNew.Enabled = False
            lnkNew.Enabled = False
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Writes seven permission flags into Session. All start granted, and the user named SUPERVISOR
    ''' (any case) leaves at once with everything granted. For other users a settings string from
    ''' gf_GetSecuritySettings is parsed into bySecurity, and its zeros revoke rights, but only
    ''' while Session("gb_SecurityOn") is true.
    ''' </summary>
    Private Function fp_GetBillingSchdUserSecurity(ByVal UID As String) As Boolean
        Dim sSql As String
        Dim iCounter As Short
        ' Declared with upper bound 6, so it has seven slots, one per permission check below
        ' (indexes 0 to 6).
        Dim bySecurity(6) As Byte

        'By default, we have all access rights
        Session("giAllowToUseBS") = True
        Session("giBSAllowUpdate") = True
        Session("giBSAllowDelete") = True
        Session("giBSAllowAddNew") = True
        Session("giBSAllowRUDEmployeeData") = True
        Session("giBS_SkipEmployeeControl") = True
        Session("giBS_AllowEditBilled") = True

        'Check for Supervisor
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            Exit Function
        End If

        'Get current user's access rights (in order): 
        Dim slen As Short
        ' Each slot starts at 1, so a permission missing from the settings string counts as
        ' granted.
        For slen = 0 To bySecurity.Length - 1
            bySecurity(slen) = CByte("1")
        Next
        sSql = gf_GetSecuritySettings(2, UID, CType(Session("cnGlobal"), OleDbConnection), True, False)
        'Set missing entries to 1 if no record found in database for specs security 
        sSql = sSql.Replace("||", "|" & "1" & "|").Replace("||", "|" & "1" & "|").Replace("||", "|" & "1" & "|")
        ' Reads the characters at offsets 0, 2, 4 and so on, which assumes one-character values
        ' separated by one delimiter. For example "1|0|1|1|1|0|1" gives {1,0,1,1,1,0,1}.
        For slen = 0 To Len(Trim(sSql)) - 1 Step 2
            Try
                ' The slot is set to 1 before it is parsed. A non-digit character makes CByte
                ' throw, and the slot keeps 1.
                bySecurity(iCounter) = CByte("1")
            Catch
            End Try
            Try
                ' Once iCounter passes 6, both assignments throw and are caught, so entries beyond
                ' the seventh are ignored.
                bySecurity(iCounter) = CByte(sSql.Substring(slen, 1))
            Catch
            End Try
            iCounter = CShort(iCounter + 1)
        Next
        'After loading available security from DB in array -ALWAYS CHECK AGAINST ADMINCONFIG TABLE THAT SECURITY OPTION IS ON IN PROGRAM.....
        If Session("gb_SecurityOn") = True Then
            '1. ACCESS BILLING SCHEDULE SECURITY CHECK
            If bySecurity(0) = 0 Then Session("giAllowToUseBS") = False

            '2. BS UPDATE SECURITY CHECK
            If bySecurity(1) = 0 Then Session("giBSAllowUpdate") = False

            '3. BS DELETE SECURITY CHECK
            If bySecurity(2) = 0 Then Session("giBSAllowDelete") = False

            '4. BS NEW RECORD CREATE SECURITY CHECK
            If bySecurity(3) = 0 Then Session("giBSAllowAddNew") = False

            '5. BS ALLOW DELETE/UPDATE EMPLOYEE DATA SECURITY CHECK
            If bySecurity(4) = 0 Then Session("giBSAllowRUDEmployeeData") = False

            '6. BS SKIP EMPLOYEE CONTROL RELATED DATA SECURITY CHECK
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                ' With fewer than 5 paid users the employee control restriction is skipped
                ' whatever the settings say.
                Session("giBS_SkipEmployeeControl") = True
            Else
                ' This entry works the other way round from the others: a nonzero value means skip
                ' the restriction. CBool(0) is False, which keeps the restriction on.
                Session("giBS_SkipEmployeeControl") = CBool(bySecurity(5))
            End If

            '7. BS ALLOW EDIT OF BILLED RECORDS SECURITY CHECK
            If bySecurity(6) = 0 Then Session("giBS_AllowEditBilled") = False

            ' Repeats the access check at once, so a denied user gets the permission message
            ' before the page goes on loading.
            If Session("giAllowToUseBS") = False Then
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

        End If
    End Function

    ''' <summary>
    ''' Labels and the header of grid column 5 (net bill, per ff_FillControls) take their wording
    ''' from Session strings set elsewhere.
    ''' </summary>
    Private Sub fp_ImplementCustomLabels()
        Label1.Text = Session("gs_Project_CusLabels_0").ToString & ":"
        Label4.Text = Session("gs_Project_CusLabels_0").ToString & " Retainer:"
        Label5.Text = Session("Client_CustomLabel").ToString & " Retainer:"

        'Set custom label for Net Bill column in Grid
        gridBS.Columns(5).HeaderText = CStr(Session("NetBill_CustomLabel"))
        Label7.Text = CStr(Session("NetBill_CustomLabel") & ":")
    End Sub

    ''' <summary>
    ''' The key is cleared and then replaced. If the query fails in this request, the stored value
    ''' is Nothing, not an older list.
    ''' </summary>
    Private Sub fp_FloodProjectDropDownCombos()
        'do tables upfront to save time
        Session("BillingSchProjectTableAJAX") = Nothing
        Session("BillingSchProjectTableAJAX") = ff_GetDropDownDataTable("Project")
    End Sub

    ''' <summary>
    ''' Builds the project list for the autocomplete, and only the "Project" name is handled; any
    ''' other name returns the field dt unchanged. The ID column joins id, name and client with " |.
    ''' ", for example "P100 |. Main St |. C7". Recurring contract types and projects whose status
    ''' is Main or Inactive are left out.
    ''' </summary>
    Private Function ff_GetDropDownDataTable(ByVal tableName As String) As DataTable
        Dim cnTemp As OleDbConnection = CType(Session("cnGlobal"), OleDbConnection)
        Dim strFltList As String
        Dim bFiltersVar, bSecurityOnVar As Boolean
        Dim iMaxRecVar As Integer
        Dim strSQLstring As String = String.Empty
        Dim strUID As String

        bFiltersVar = chkFilters.Checked
        strUID = UCase(Session("gs_UserID"))
        iMaxRecVar = CInt(Session("MaximumRecords"))
        bSecurityOnVar = CBool(Session("gb_SecurityOn"))

        Select Case tableName
            Case "Project"
                Try
                    ' Jet and other providers write null replacement differently:
                    ' IIF(ISNULL(x),'',x) on Jet and ISNULL(x,'') elsewhere. Either way a null
                    ' ProjectName still yields an ID string.
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        strSQLstring = "SELECT ProjectID + ' |. ' +  IIF(ISNULL(ProjectName),'',ProjectName) + ' |. ' + ClientID AS ID, ProjectName, ProjectConType, ProjectConAmt, ProjectConRetainer "
                    Else
                        strSQLstring = "SELECT ProjectID + ' |. ' +  ISNULL(ProjectName,'') + ' |. ' + ClientID AS ID, ProjectName, ProjectConType, ProjectConAmt, ProjectConRetainer "
                    End If
                    ' While the employee-control restriction applies to a non-supervisor with
                    ' security on, the inner join keeps only projects listed for this user in
                    ' EmployeeControl rows with ControlType 1.
                    If CBool(Session("giBS_SkipEmployeeControl") = False And strUID <> "SUPERVISOR" And bSecurityOnVar) Then
                        strSQLstring = strSQLstring & "FROM Project INNER JOIN " &
                                    "(SELECT ControlID FROM EmployeeControl WHERE EmployeeControl.ControlType = 1 " &
                                    "AND EmployeeControl.EmployeeID = '" & strUID & "') ec " &
                                    "ON Project.ProjectID = ec.ControlID "
                    Else
                        strSQLstring = strSQLstring & "FROM Project "
                    End If
                    strSQLstring = strSQLstring & "WHERE  (ProjectConType <> 'Recurring') AND (ProjectStatus <> 'Main') AND (ProjectConType <> 'Recurring With Cap') And (ProjectStatus <> 'Inactive') And (ProjectConType <> 'Recurring + Expense') "

                    ' Users without the employee-data right also get rows filtered by their own
                    ' EmployeeID.
                    If Not CBool(Session("giBSAllowRUDEmployeeData")) Then
                        strSQLstring = strSQLstring & " AND (EmployeeID='" & Session("gs_UserID") & "') "
                    End If

                    ' With filters checked, the user's PROJ_FILTERS setting becomes an IN list,
                    ' and an empty setting adds no condition.
                    If bFiltersVar Then
                        Session("fs_ProjectFilterList") = gf_GetSettings(cnTemp, "PROJ_FILTERS", "", True, strUID)
                        strFltList = Session("fs_ProjectFilterList")
                        ' A trailing comma is removed so the IN list is well formed, for example
                        ' "A,B," becomes "A,B".
                        If strFltList.EndsWith(",") Then strFltList = strFltList.Substring(0, strFltList.Length - 1)
                        Session("fs_ProjectFilterList") = strFltList
                        If Session("fs_ProjectFilterList") <> "" Then strSQLstring = strSQLstring & " AND (ProjectID IN(" & Session("fs_ProjectFilterList") & ")) "
                    End If
                    strSQLstring = strSQLstring & "ORDER BY ProjectID;"

                    ' The result is capped using the Session MaximumRecords value passed in here.
                    dt = gf_GetDataTable(cnTemp, strSQLstring, 0, 10, iMaxRecVar, True)


                Catch ex As Exception
                End Try

        End Select
        Return dt
    End Function

    ''' <summary>
    ''' Runs after all event handlers, so Save and Update are shown exactly when they ended up
    ''' enabled. This overrides the visibility that fp_HideShowControls set earlier in the request.
    ''' </summary>
    Protected Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        fp_AddControlAttributes()

        If cmdSave.Enabled = False Then
            cmdSave.Visible = False
            lnkSave.Visible = False
        Else
            cmdSave.Visible = True
            lnkSave.Visible = True
        End If
        If cmdUpdate.Enabled = False Then
            cmdUpdate.Visible = False
            lnkUpdate.Visible = False
        Else
            cmdUpdate.Visible = True
            lnkUpdate.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Re-adds the client-side handlers on every render, because several of them embed current
    ''' Session flags and the filter checkbox state.
    ''' </summary>
    Private Sub fp_AddControlAttributes()
        txtProj.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'BillingSchProjectTableAJAX',true)")
        txtProj.Attributes.Add("autocomplete", "off")
        txtProj.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProj')")
        ' After the list window has been opened (HiddenField1 = 1), returning focus to txtProj
        ' posts back. The value the window placed in txtProj then reaches the server, and
        ' txtProj_TextChanged reloads the project if it changed.
        txtProj.Attributes.Add("onfocus", "javascript:if(document.getElementById('HiddenField1').value==1) __doPostBack('txtProject','');")

        If chkFilters.Checked Then
            ' The two branches differ only in the flts value. The Session flags go into the query
            ' string as their text form, for example True or False.
            lstproj.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=22&ReqObj=1&reqtextbxName=txtProj&flts=True&SkipEmployeeControl=" & Session("giBS_SkipEmployeeControl") & "&EmpMNGR=" & Session("giBSAllowRUDEmployeeData") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;" & "document.getElementById('HiddenField1').value=1;")
        Else
            lstproj.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=22&ReqObj=1&reqtextbxName=txtProj&flts=False&SkipEmployeeControl=" & Session("giBS_SkipEmployeeControl") & "&EmpMNGR=" & Session("giBSAllowRUDEmployeeData") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;" & "document.getElementById('HiddenField1').value=1;")
        End If

        'IE specific code >>
        If Request.Browser.Browser.ToString.ToUpper <> "IE" Then
            txtAmtEdtble.Attributes.Add("onchange", "javascript:calculateValues('BSDAMOUNT');")
            txtRetEdtble.Attributes.Add("onchange", "javascript:calculateValues('BSDRETAINER');")
            txtPerCntAmtEdtble.Attributes.Add("onchange", "javascript:calculateValues('BSDPERCENT');")
            txtPerRetAmtEdtble.Attributes.Add("onchange", "javascript:calculateValues('BSDRETAINERAPPLIEDPERC');")
        Else
            txtAmtEdtble.Attributes.Add("onblur", "javascript:calculateValues('BSDAMOUNT');")
            txtRetEdtble.Attributes.Add("onblur", "javascript:calculateValues('BSDRETAINER');")
            txtPerCntAmtEdtble.Attributes.Add("onblur", "javascript:calculateValues('BSDPERCENT');")
            txtPerRetAmtEdtble.Attributes.Add("onblur", "javascript:calculateValues('BSDRETAINERAPPLIEDPERC');")
        End If

        ' Each keystroke passes the field through currencyValidate and writes the result back.
        txtAmtEdtble.Attributes.Add("onkeyup", "javascript:document.getElementById('txtAmtEdtble').value = currencyValidate( this.value);")
        txtRetEdtble.Attributes.Add("onkeyup", "javascript:document.getElementById('txtRetEdtble').value = currencyValidate( this.value);")
        txtPerCntAmtEdtble.Attributes.Add("onkeyup", "javascript:document.getElementById('txtPerCntAmtEdtble').value = currencyValidate( this.value);")
        txtPerRetAmtEdtble.Attributes.Add("onkeyup", "javascript:document.getElementById('txtPerRetAmtEdtble').value = currencyValidate( this.value);")


        'dates
        ddDay.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")
        ' Each of the three date dropdowns triggers the same validation of the whole
        ' day/month/year combination.
        ddMonth.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")
        ddYear.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")

        ' Notes are cleaned on blur and restricted keystroke by keystroke.
        txtBSNotesEdtble.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtBSNotesEdtble.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")

    End Sub

#End Region

#Region "    TextChanged / Clicked - Events "

    ''' <summary>
    ''' Clears the edit fields first, so the Save state is worked out for the new project text. It
    ''' then reloads the contract and retainer figures and rebinds. ff_Bindgrid already recomputes
    ''' the totals, so they are computed twice here.
    ''' </summary>
    Protected Sub txtProj_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProj.TextChanged
        Call fp_NewEL()
        Call fp_FillTextBoxes()
        Call ff_Bindgrid()
        Call ff_SummaryTotals()
        txtProj.Focus()
    End Sub

    ''' <summary>
    ''' Loads the project's contract and works out its retainers. Client retainer is the client's
    ''' retainer payments booked under '{CLIENT RETAINER}' minus CRA applied on transactions.
    ''' Project retainer is this project's retainer payments minus PRA applied. For contract 10000,
    ''' client 3000−1000 = 2000 and project 1500−500 = 1000, so net billable = 10000 − 3000 = 7000.
    ''' </summary>
    Private Sub fp_FillTextBoxes()
        Dim strProj As String = txtProj.Text
        Dim PCA, PRA As Double
        Dim sParameter1, sParameter2, sParameter3 As String
        Dim cmd As OleDbCommand
        Dim cnn As OleDbConnection
        Dim dr As OleDbDataReader
        PCA = 0 : PRA = 0

        ' Both tests check the same thing, so the block runs for any non-empty project text.
        If strProj <> String.Empty Or strProj <> "" Then
            cmd = New OleDbCommand
            cnn = CType(Session("cnGlobal"), OleDbConnection)
            sParameter1 = "select ProjectConType , projectConAmt , ProjectconRetainer, ClientID, ProjectID from Project WHERE ProjectID = '" & txtProj.Text.Replace("'", "''") & "'"
            cmd.CommandText = sParameter1
            cmd.Connection = cnn
            dr = cmd.ExecuteReader()
            ' A SELECT returns fields even when it returns no rows. An unknown project therefore
            ' skips the loop, the boxes keep their earlier values, and net billable is still
            ' recomputed from them.
            If dr.FieldCount <> 0 Then
                While dr.Read
                    txtContractType.Text = dr("ProjectConType").ToString
                    txtContractAmt.Text = dr("projectConAmt").ToString
                    ' An empty contract amount becomes 0 so the later Val and CDbl calls get a
                    ' number.
                    If txtContractAmt.Text = String.Empty Or txtContractAmt.Text = "" Then
                        txtContractAmt.Text = 0
                    End If
                    'retainer value calculation
                    sParameter2 = "SELECT SUM(Payment.PayAmt) as qResult "
                    sParameter2 = sParameter2 & "FROM TransactionTable INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID "
                    sParameter2 = sParameter2 & "WHERE (TransactionTable.ClientID = '" & dr("ClientID").ToString.Replace("'", "''") & "' AND TransactionTable.ProjectID = '{CLIENT RETAINER}') "
                    ' Only payments whose PayRetainer equals -1 count as retainer payments.
                    sParameter2 = sParameter2 & "AND (Payment.PayRetainer=-1);"
                    sParameter2 = CStr(gf_ExecuteQueryScalar(sParameter2, cnn))
                    ' An empty scalar result leaves the running value at 0.
                    If sParameter2 <> "" Then
                        PCA = CDbl(sParameter2)
                    End If

                    sParameter2 = "SELECT SUM(TransactionTable.CRA) as qResult "
                    sParameter2 = sParameter2 & "From TransactionTable "
                    sParameter2 = sParameter2 & "WHERE (TransactionTable.ClientID = '" & dr("ClientID").ToString.Replace("'", "''") & "') "
                    sParameter2 = sParameter2 & "AND (TransactionTable.InvRetainerAmtApplied <> 0);"
                    sParameter2 = CStr(gf_ExecuteQueryScalar(sParameter2, cnn))
                    If sParameter2 <> "" Then
                        PRA = CDbl(sParameter2)
                    End If

                    ' The difference is rounded to the global number of decimal places.
                    txtClientRetainer.Text = Decimal.Round(Decimal.Subtract(CDec(PCA), CDec(PRA)), gs_DecimalPlaces)
                    ''project retainer amount
                    PCA = 0
                    PRA = 0
                    sParameter3 = "SELECT Sum(Payment.PayAmt) AS SumOfPayAmt "
                    sParameter3 = sParameter3 & "FROM TransactionTable INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID "
                    sParameter3 = sParameter3 & "WHERE (((TransactionTable.ProjectID) ='" & dr("ProjectID").ToString.Replace("'", "''") & "') "
                    sParameter3 = sParameter3 & "AND ((Payment.PayRetainer)=-1));"
                    sParameter3 = CStr(gf_ExecuteQueryScalar(sParameter3, cnn))
                    If sParameter3 <> "" Then
                        PCA = CDbl(sParameter3)
                    End If

                    sParameter3 = "SELECT Sum(TransactionTable.PRA) AS RetAmtApplied "
                    sParameter3 = sParameter3 & "From TransactionTable "
                    sParameter3 = sParameter3 & "Where (TransactionTable.InvRetainerAmtApplied <> 0) "
                    sParameter3 = sParameter3 & "AND (TransactionTable.ProjectID ='" & dr("ProjectID").ToString.Replace("'", "''") & "') "
                    sParameter3 = sParameter3 & ";"
                    sParameter3 = CStr(gf_ExecuteQueryScalar(sParameter3, cnn))
                    If sParameter3 <> "" Then
                        PRA = CDbl(sParameter3)
                    End If

                    txtRetAmt.Text = Decimal.Round(Decimal.Subtract(CDec(PCA), CDec(PRA)), gs_DecimalPlaces)
                End While
                dr.Close()
                ' Val reads the leading number of each box. Net billable is contract minus the sum
                ' of both retainers, rounded to 2 places.
                txtNetBillable.Text = Decimal.Round(CDec(Val(txtContractAmt.Text) - Convert.ToDouble(CDec(Val(txtRetAmt.Text())) + CDec(Val(txtClientRetainer.Text)))), 2)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Cell 16 holds the row status. Rows marked "P" are shown in blue, and when editing billed
    ''' records is not allowed their imgEdit button is disabled. All other rows are black.
    ''' </summary>
    Private Sub fp_SetGridRowColor()
        Dim iNumOfItems As Integer = gridBS.Items.Count

        Dim GridRow As DataGridItem
        Dim imgRecBilled As ImageButton
        Dim sStatus As String
        Dim iCounter As Int16
        For iCounter = 0 To iNumOfItems - 1
            sStatus = gridBS.Items(iCounter).Cells(16).Text

            If sStatus = "P" Then
                gridBS.Items(iCounter).ForeColor = Drawing.Color.Blue
                If Session("giBS_AllowEditBilled") = False Then
                    GridRow = gridBS.Items(iCounter)
                    imgRecBilled = CType(GridRow.FindControl("imgEdit"), ImageButton)
                    imgRecBilled.Enabled = False
                End If

            Else
                gridBS.Items(iCounter).ForeColor = Drawing.Color.Black
            End If
        Next
    End Sub

    ''' <summary>
    ''' Both the select and the delete button raise this event first, and their CommandArgument says
    ''' which one was clicked. The choice is kept in ViewState for gridBS_SelectedIndexChanged,
    ''' which fires next. Any other argument leaves the value from an earlier postback in place.
    ''' </summary>
    Protected Sub gridBS_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridBS.ItemCommand
        Dim sCmd As String = e.CommandArgument.ToString
        If sCmd = "SelectRow" Then
            ViewState("action") = "Select"
        ElseIf sCmd = "DeleteRow" Then
            ViewState("action") = "Delete"
        End If
    End Sub

    ''' <summary>
    ''' Only data rows carry the delete button, so header and footer rows are skipped. A false
    ''' result from confirm cancels the click on the client.
    ''' </summary>
    Protected Sub gridBS_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridBS.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim imgDeleteButton As ImageButton = CType(e.Item.FindControl("imgDeleteButton"), ImageButton)
            imgDeleteButton.Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the selected record?');")
        End If
    End Sub

    ''' <summary>
    ''' Reads the action stored by gridBS_ItemCommand. Delete removes the row, renumbers the rest
    ''' and rebinds. Select loads the row into the edit panel, turns New and Update on before
    ''' security can turn them back off, and turns Save off because the row already exists.
    ''' </summary>
    Protected Sub gridBS_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridBS.SelectedIndexChanged
        If ViewState("action") = "Delete" Then
            Call ff_DeleteRecord()
            Call fp_AfterRecordDelete()
            Call ff_Bindgrid()
        Else
            Call ff_FillControls()
            lnkNew.Enabled = True
            lnkUpdate.Enabled = True
            cmdNew.Enabled = True
            cmdUpdate.Enabled = True
            Call fp_ImplementSecurities()
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            Call fp_HideShowControls("HIDE_GRID")
        End If
    End Sub

    ''' <summary>
    ''' Copies the selected grid row into the edit controls, using the cell positions noted on each
    ''' line. The check boxes are read from controls inside the row, not from cell text.
    ''' </summary>
    Private Sub ff_FillControls()
        Dim objDate As DateTime
        txtBill.Text = gridBS.SelectedItem.Cells(2).Text    'Bill #
        txtAmtEdtble.Text = gridBS.SelectedItem.Cells(3).Text   'Amount
        txtRetEdtble.Text = gridBS.SelectedItem.Cells(4).Text   'retainer
        txtNetBilEdble.Text = gridBS.SelectedItem.Cells(5).Text   'Net bill
        chkExp.Checked = CType(gridBS.SelectedItem.FindControl("ChkBSDInclExp"), System.Web.UI.WebControls.CheckBox).Checked    'expense
        chkExt.Checked = CType(gridBS.SelectedItem.FindControl("ChkBSDInclExt"), System.Web.UI.WebControls.CheckBox).Checked       'extra
        txtPerCntAmtEdtble.Text = gridBS.SelectedItem.Cells(8).Text  'percentage
        txtPerRetAmtEdtble.Text = gridBS.SelectedItem.Cells(9).Text 'RETAINER PERC

        ' An empty bound cell renders as "&nbsp;"; in that case the date dropdowns return to their
        ' placeholder values.
        If gridBS.SelectedItem.Cells(10).Text <> "" And gridBS.SelectedItem.Cells(10).Text <> "&nbsp;" Then


            ' The cell text is parsed as a date under the current culture and split into the three
            ' dropdown values.
            objDate = CType(gridBS.SelectedItem.Cells(10).Text, Date)
            ddMonth.SelectedValue = CStr(objDate.Month)
            ddDay.SelectedValue = CStr(objDate.Day)
            ddYear.SelectedValue = CStr(objDate.Year)
        Else
            ddMonth.SelectedValue = "MM"
            ddDay.SelectedValue = "DD"
            ddYear.SelectedValue = "YYYY"
        End If
        ' An empty notes cell renders as "&nbsp;", which becomes an empty notes box.
        txtBSNotesEdtble.Text = IIf(gridBS.SelectedItem.Cells(11).Text = "&nbsp;", "", gridBS.SelectedItem.Cells(11).Text.Trim & "")
        ChkShwNotes.Checked = CType(gridBS.SelectedItem.FindControl("ChkShwNotOnInv"), System.Web.UI.WebControls.CheckBox).Checked    'SHOW NOTES ON INVOICE
    End Sub

    ''' <summary>
    ''' Opens the edit panel before fp_NewEL, so cmdEditClose is visible when fp_NewEL decides
    ''' whether Save may be enabled.
    ''' </summary>
    Protected Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        Call fp_HideShowControls("HIDE_GRID")
        Call fp_NewEL()
        Call ff_Bindgrid()
    End Sub

    ''' <summary>
    ''' Resets the edit panel for a new row: amounts go to "0", text and check boxes are cleared,
    ''' dates return to their placeholders, and Update is turned off since no row is selected. Save
    ''' is enabled only when a project is set and the edit panel is open, and fp_ImplementSecurities
    ''' runs afterwards so missing rights still win.
    ''' </summary>
    Private Sub fp_NewEL()
        Dim blnCalGrid As Boolean = False

        txtAmtEdtble.Text = "0" ' formerly string.empty
        txtRetEdtble.Text = "0"  'formerly string empty
        txtPerCntAmtEdtble.Text = "0" ' previously string Empty
        txtPerRetAmtEdtble.Text = "0" 'previously string  Empty

        txtBill.Text = String.Empty
        txtNetBilEdble.Text = String.Empty
        txtBSNotesEdtble.Text = ""


        If txtProj.Text.Trim = "" Then
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        Else
            'To check if on readonly mode
            If cmdEditClose.Visible Then
                cmdSave.Enabled = True
                lnkSave.Enabled = True
            End If
            Call fp_ImplementSecurities()
        End If
        chkExp.Checked = False
        chkExt.Checked = False
        ChkShwNotes.Checked = False

        lnkUpdate.Enabled = False
        cmdUpdate.Enabled = False
        ddMonth.SelectedValue = "MM"
        ddDay.SelectedValue = "DD"
        ddYear.SelectedValue = "YYYY"
    End Sub

    ''' <summary>
    ''' Inserts a new row for the current project. Its bill number is the grid row count plus one (3
    ''' rows give BSDBillNum 4), and its key BSDCounter is a new GUID. The SQL and Jet branches
    ''' differ only in how date and GUID literals are written. An exception inside the Try is
    ''' caught, so the grid is rebound, a "New" entry is logged and True is returned on that path
    ''' too.
    ''' </summary>
    Public Function fp_SaveRecord() As Boolean
        Dim sDateVal As String
        Dim iCount As Integer
        Dim sNow, sSQLstring As String
        Dim cn As OleDbCommand
        Dim bHasDate As Boolean

        Try
            iCount = gridBS.Items.Count + 1
            ' Any placeholder left in the day, month or year dropdown means no date is stored.
            bHasDate = Not (ddMonth.SelectedValue = "MM" Or ddDay.SelectedValue = "DD" Or ddYear.SelectedValue = "YYYY")
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                If Not bHasDate Then
                    ' This sentinel is never sent to the database. It only tells the IIf calls
                    ' below to leave out the BSDDate column and its value.
                    sDateVal = "'MM/DD/YYYY'"
                Else
                    sDateVal = "?"
                End If
                ' LastUpdated is the current UTC time written as a literal: single quotes for SQL
                ' and # delimiters for Jet.
                sNow = "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"

                'INSERT STATEMENT FOR BILLING SCHEDULE DETAIL TABLE..
                sSQLstring = "INSERT INTO BillingScheduleDetail(BSDAmount, BSDPercent, "
                sSQLstring = sSQLstring & IIf(sDateVal = "'MM/DD/YYYY'", "", "BSDDate,")
                sSQLstring = sSQLstring & "BSDInclExp, BSDInclExtra, BSDNotes,  BSDRetainerAppliedAmt, BSDRetainerAppliedPerc,"

                sSQLstring = sSQLstring & "BSShowNotesonInv, calc_BSDNetBill, LastUpdated, ProjectID ,BSDCounter,BSDBillNum) "

                ' Numeric fields are embedded as literals after conversion by
                ' gf_ConvertNumToUSDecimal, while notes, date and project id go in as parameters.
                sSQLstring = sSQLstring & " VALUES (" & gf_ConvertNumToUSDecimal(txtAmtEdtble.Text.Trim) & ", "
                sSQLstring = sSQLstring & gf_ConvertNumToUSDecimal(txtPerCntAmtEdtble.Text.Trim) & ", "

                sSQLstring = sSQLstring & IIf(sDateVal = "'MM/DD/YYYY'", "", sDateVal & " , ")
                'CHKEXP
                sSQLstring = sSQLstring & CInt(chkExp.Checked) & ", "
                ' CHKEXT
                sSQLstring = sSQLstring & CInt(chkExt.Checked) & ","
                'TXTBSNOTES
                sSQLstring = sSQLstring & "?,"

                'TXTRET
                sSQLstring = sSQLstring & gf_ConvertNumToUSDecimal(txtRetEdtble.Text.Trim) & ","
                'Percent retainer
                sSQLstring = sSQLstring & gf_ConvertNumToUSDecimal(txtPerRetAmtEdtble.Text.Trim) & ", "

                'chkshwnotes
                sSQLstring = sSQLstring & CInt(ChkShwNotes.Checked) & ", "
                ' txtNetBilEdble
                sSQLstring = sSQLstring & gf_ConvertNumToUSDecimal(txtNetBilEdble.Text) & ", "
                'sNow
                sSQLstring = sSQLstring & sNow & ", ?, "


                ' On SQL the GUID is a quoted '{...}' string. The Jet branch below uses the {guid
                ' {...}} literal form instead.
                sSQLstring = sSQLstring & "'{" & Guid.NewGuid.ToString & "}', " & iCount & ")"

            Else
                If Not bHasDate Then
                    sDateVal = "#MM/DD/YYYY#"
                Else
                    sDateVal = "?"
                End If
                sNow = "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"

                'INSERT STATEMENT FOR BILLING SCHEDULE DETAIL TABLE..
                sSQLstring = "INSERT INTO BillingScheduleDetail(BSDAmount, BSDPercent, "
                sSQLstring = sSQLstring & IIf(sDateVal = "#MM/DD/YYYY#", "", "BSDDate,")
                sSQLstring = sSQLstring & "BSDInclExp, BSDInclExtra, BSDNotes,  BSDRetainerAppliedAmt, BSDRetainerAppliedPerc,"

                sSQLstring = sSQLstring & "BSShowNotesonInv, calc_BSDNetBill, LastUpdated, ProjectID ,BSDCounter,BSDBillNum) "

                sSQLstring = sSQLstring & " VALUES (" & gf_ConvertNumToUSDecimal(txtAmtEdtble.Text.Trim) & ", "
                sSQLstring = sSQLstring & gf_ConvertNumToUSDecimal(txtPerCntAmtEdtble.Text.Trim) & ", "

                sSQLstring = sSQLstring & IIf(sDateVal = "#MM/DD/YYYY#", "", sDateVal & " , ")
                'CHKEXP
                sSQLstring = sSQLstring & CInt(chkExp.Checked) & ", "
                ' CHKEXT
                sSQLstring = sSQLstring & CInt(chkExt.Checked) & ","
                'TXTBSNOTES
                sSQLstring = sSQLstring & "?,"

                'TXTRET
                sSQLstring = sSQLstring & gf_ConvertNumToUSDecimal(txtRetEdtble.Text.Trim) & ","
                'Percent retainer
                sSQLstring = sSQLstring & gf_ConvertNumToUSDecimal(txtPerRetAmtEdtble.Text.Trim) & ", "

                'chkshwnotes
                sSQLstring = sSQLstring & CInt(ChkShwNotes.Checked) & ", "
                ' txtNetBilEdble
                sSQLstring = sSQLstring & gf_ConvertNumToUSDecimal(txtNetBilEdble.Text) & ", "
                'sNow
                sSQLstring = sSQLstring & sNow & ", ?, "


                sSQLstring = sSQLstring & "{guid {" & Guid.NewGuid.ToString & "}}, " & iCount & ")"

            End If

            ' OleDb matches ? placeholders by position, so parameters must be added in statement
            ' order: date (when present), notes, then project id.
            cn = New OleDbCommand(sSQLstring, CType(Session("cnGlobal"), OleDbConnection))
            If bHasDate Then
                ' The date is built from the dropdown values. An impossible combination such as 31
                ' February throws, the exception is caught, and nothing is inserted.
                cn.Parameters.Add("@BSDDate", OleDbType.Date).Value = New DateTime(CInt(ddYear.SelectedValue), CInt(ddMonth.SelectedValue), CInt(ddDay.SelectedValue))
            End If
            cn.Parameters.Add("@BSDNotes", OleDbType.VarWChar).Value = gf_CleanString(txtBSNotesEdtble.Text.Trim)
            cn.Parameters.Add("@ProjectID", OleDbType.VarWChar).Value = txtProj.Text.Trim
            cn.ExecuteNonQuery()
            cn.Dispose()
        Catch objException As Exception
        Finally
            'Sort the grid 
            Call ff_Bindgrid()
        End Try

        WriteToEventLogFile(Session("gs_UserID").ToString, "Billing Schedule", "New", txtProj.Text)
        fp_SaveRecord = True
    End Function

    ''' <summary>
    ''' Keeps amount, amount percent, retainer and retainer percent consistent, based on which field
    ''' changed, then sets net bill to amount minus retainer. Negative entries are made positive,
    ''' and percentages are rounded to 4 places.
    ''' </summary>
    Private Sub ff_CalculateValues(ByVal txtboxvalue As String)
        Dim sAmount As String
        Select Case txtboxvalue.ToUpper
            Case "BSDAMOUNT"
                'AMOUNT
                ' Perc = ((str1 / str2) * 100);
                sAmount = txtAmtEdtble.Text

                ' A blank amount becomes "0" both locally and in the box.
                If sAmount = "" Then
                    sAmount = "0"
                    txtAmtEdtble.Text = "0"
                End If

                If CDbl(sAmount) < 0 Then
                    sAmount = Math.Abs(CDbl(sAmount)).ToString
                    txtAmtEdtble.Text = sAmount
                End If

                If IsDBNull(txtContractAmt.Text) Then txtContractAmt.Text = "0"
                If txtContractAmt.Text <> "" And CType(txtContractAmt.Text, Double) <> "0" Then
                    Try

                        ' The percent is amount over contract, for example 2500 / 10000 × 100 =
                        ' 25. A zero contract gives 0.
                        txtPerCntAmtEdtble.Text = Math.Round(CType(sAmount, Double) / CType(Val(txtContractAmt.Text), Double) * 100, 4)
                    Catch ex As DivideByZeroException
                        txtPerCntAmtEdtble.Text = "0"
                    End Try
                Else
                    txtPerCntAmtEdtble.Text = "0"
                End If

            Case "BSDRETAINER"
                'RETAINER
                sAmount = txtRetEdtble.Text.Trim & ""

                If sAmount = "" Then
                    sAmount = "0"
                End If

                ' A zero retainer clears both retainer fields and goes straight to the net bill
                ' step.
                If sAmount = "0" Then
                    txtPerRetAmtEdtble.Text = "0"
                    txtRetEdtble.Text = "0"
                    Exit Select
                End If

                If IsDBNull(txtRetAmt.Text) Then txtRetAmt.Text = "0"
                If IsDBNull(txtClientRetainer.Text) Then txtClientRetainer.Text = "0"
                If CType(txtRetAmt.Text, Double) + CType(txtClientRetainer.Text, Double) <> "0" Then
                    ' The percent is relative to the project and client retainers together, for
                    ' example 500 / (1000 + 2000) × 100 = 16.6667.
                    txtPerRetAmtEdtble.Text = Math.Round(CType(sAmount, Double) / (CType(txtRetAmt.Text, Double) + CType(txtClientRetainer.Text, Double)) * 100, 4)
                Else
                    txtPerRetAmtEdtble.Text = "0"
                End If

            Case "BSDPERCENT"
                '' AMOUNT + RETAINER
                sAmount = txtPerCntAmtEdtble.Text.Trim & ""
                If sAmount = "" Then
                    sAmount = "0"
                End If
                If CDbl(sAmount) < 0 Then
                    sAmount = CStr(Math.Abs(CDbl(sAmount)))
                    txtPerCntAmtEdtble.Text = sAmount
                End If
                'amountpercentage  = sAmount * 0.01 * contract amt
                txtAmtEdtble.Text = CType(CType(sAmount, Double) * CType("0" & Session("currencyDecimalSeparator") & "01", Double), Double) * CType(txtContractAmt.Text, Double)
            Case "BSDRETAINERAPPLIEDPERC"
                ''retainer percentage
                sAmount = txtPerRetAmtEdtble.Text.Trim & ""
                If sAmount = "" Then
                    sAmount = "0"
                    txtPerRetAmtEdtble.Text = "0"
                End If
                If CDbl(sAmount) < 0 Then
                    sAmount = CStr(Math.Abs(CDbl(sAmount)))
                    txtPerRetAmtEdtble.Text = sAmount
                End If
                ' Converts the retainer percent back to an amount against both retainers combined:
                ' 16.6667 % of 3000 gives about 500.
                txtRetEdtble.Text = CType(CType(sAmount, Double) * CType("0" & Session("currencyDecimalSeparator") & "01", Double), Double) * (CType(txtRetAmt.Text, Double) + CType(txtClientRetainer.Text, Double))
                '"ret percent* .01 * retainer"
        End Select
        Try
            ' For example 2500 − 500 = 2000. If either box is not numeric, the net bill keeps its
            ' previous value.
            txtNetBilEdble.Text = CDbl(txtAmtEdtble.Text) - CDbl(txtRetEdtble.Text)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The image button and the link share one save path.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        lnkSave_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Saves a new row after several checks. A project must be chosen, and the percentages are
    ''' recomputed from amount and retainer, so the amounts take precedence over typed percentages.
    ''' A row with no net bill and no retainer is refused. A full date on or before the closing date
    ''' is refused. After saving, totals are refreshed and the edit fields are reset.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        If txtProj.Text = String.Empty Or txtProj.Text = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_BillingSchedule), "Alert Message", "<script language=Javascript> alert('Please select the project first'); </script>")
            Exit Sub
        End If
        ff_CalculateValues("BSDAMOUNT")
        ff_CalculateValues("BSDRETAINER")
        ' Amount 0 with retainer 0 gives net "0" and is refused. Amount 500 with retainer 500 also
        ' gives net 0 but passes, because the retainer is not zero.
        If txtAmtEdtble.Text = "" Or txtNetBilEdble.Text = "0" Then
            If (txtRetEdtble.Text = "" Or txtRetEdtble.Text = "0") Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_BillingSchedule), "Alert Message", "<script language=Javascript> alert('Please enter amount first'); </script>")
                Exit Sub
            End If
        End If

        If Not Session("gs_ClosingDate") Is Nothing Then
            Dim sDateVal As String
            Dim isDateFlag As Boolean
            isDateFlag = True
            If ddDay.SelectedValue = "DD" Or ddMonth.SelectedValue = "MM" Or ddYear.SelectedValue = "YYYY" Then
                isDateFlag = False
            End If

            sDateVal = gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
            If isDateFlag Then
                If Session("gs_ClosingDate").ToString.Trim <> "" Then
                    ' A date equal to the closing date is refused as well as earlier ones.
                    If CDate(sDateVal) <= CDate(Session("gs_ClosingDate")) Then
                        Alert.Show("Reminder Date cannot be set to a date older than the closing date.", "alert")
                        Exit Sub
                    End If
                End If
            End If
        End If

        If fp_SaveRecord() Then
        End If

        Call ff_SummaryTotals()

        fp_NewEL()
    End Sub

    ''' <summary>
    ''' Rebinds in BSDBillNum order, then rewrites the bill numbers as 1 to n in that order to close
    ''' the gap left by a delete. For example 1,2,3,4 with 2 deleted becomes 1,3,4, which are
    ''' renumbered 1,2,3. Table row i is paired with grid item i, whose cell 14 supplies the GUID
    ''' key.
    ''' </summary>
    Private Sub fp_AfterRecordDelete()
        Try
            Dim dgTable As DataTable
            Dim strSQLstring As String
            Dim i As Integer

            dgTable = New DataTable


            strSQLstring = "SELECT BSDAmount, BSDBillNum, BSDBillSchedAmtPerc, BSDCounter, BSDDate, BSDInclExp, BSDInclExtra, BSDNotes, "
            strSQLstring = strSQLstring & " BSDPercent, BSDRetainerAppliedAmt, BSDRetainerAppliedPerc, BSDStatus, BSShowNotesonInv, calc_BSDNetBill, "
            strSQLstring = strSQLstring & " BillingScheduleDetail.LastUpdated AS LastUpdated, BillingScheduleDetail.ProjectID AS ProjectID, "
            strSQLstring = strSQLstring & " BillingScheduleDetail.TransactionID AS TransactionID, BillingScheduleDetail.TransNumOld AS TransNumOld, "
            strSQLstring = strSQLstring & " TransactionTable.TransactionInvBillAmt AS TransactionInvBillAmt, TransactionTable.TransactionInvNum AS TransactionInvNum "
            strSQLstring = strSQLstring & " FROM BillingScheduleDetail LEFT JOIN TransactionTable ON BillingScheduleDetail.TransactionID = TransactionTable.TransactionID "
            strSQLstring = strSQLstring & " WHERE BillingScheduleDetail.ProjectID='" & txtProj.Text.Trim.Replace("'", "''") & "' ORDER BY BSDBillNum;"

            dgTable = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), strSQLstring)
            gridBS.DataSource = dgTable
            gridBS.DataBind()

            Dim sSQLString As String
            Dim cn As OleDbCommand
            'serial# update in database
            For i = 0 To dgTable.Rows.Count - 1
                sSQLString = "Update BillingScheduleDetail Set BSDBillNum = " & i + 1 & " where BSDCounter = ?"
                cn = New OleDbCommand
                cn = New OleDbCommand(sSQLString, CType(Session("cnGlobal"), OleDbConnection))
                cn.Parameters.Add("@BSDCounter", OleDbType.Guid).Value = New Guid(gridBS.Items(i).Cells(14).Text.Trim)
                cn.ExecuteNonQuery()
            Next

        Catch objException As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the selected row by the GUID key in cell 14, clears the edit fields and logs a
    ''' "Delete" entry. This method has no Try, so a bad key or a failing delete propagates to
    ''' gridBS_SelectedIndexChanged.
    ''' </summary>
    Private Sub ff_DeleteRecord()
        Dim delAT, sSQL As String
        Dim cmdDelete As OleDbCommand


        delAT = gridBS.SelectedItem.Cells(14).Text
        sSQL = "DELETE FROM BillingScheduleDetail WHERE BSDCounter = ?"
        cmdDelete = New OleDbCommand(sSQL, CType(Session("cnGlobal"), OleDbConnection))
        cmdDelete.Parameters.Add("@BSDCounter", OleDbType.Guid).Value = New Guid(delAT.Trim)
        cmdDelete.ExecuteNonQuery()
        cmdDelete.Dispose()

        fp_NewEL()

        WriteToEventLogFile(Session("gs_UserID").ToString, "Billing Schedule", "Delete", txtProj.Text)
    End Sub

    ''' <summary>
    ''' Sums the amount, percent, retainer, retainer percent and net bill cells of the grid items
    ''' currently rendered, for example amounts 2500 and 1500 give 4000. With no items every total
    ''' is 0.
    ''' </summary>
    Private Sub ff_SummaryTotals()
        Dim intVar As Integer = 0
        Dim TotalAmount As Double = 0
        Dim TotalRetainer As Double = 0, TotalNetBill As Double = 0, TotalPercent As Double = 0, TotalRetPercent As Double = 0
        While intVar <= gridBS.Items.Count - 1
            TotalAmount = TotalAmount + CDbl(gridBS.Items(intVar).Cells(3).Text)
            TotalPercent = TotalPercent + CDbl(gridBS.Items(intVar).Cells(8).Text)
            TotalRetainer = TotalRetainer + CDbl(gridBS.Items(intVar).Cells(4).Text)
            TotalRetPercent = TotalRetPercent + CDbl(gridBS.Items(intVar).Cells(9).Text)
            TotalNetBill = TotalNetBill + CDbl(gridBS.Items(intVar).Cells(5).Text)
            intVar = intVar + 1
        End While
        txtSumryBillAmount.Text = CStr(TotalAmount)
        txtSumryAmtPercnt.Text = CStr(TotalPercent)
        txtSumRetAmt.Text = CStr(TotalRetainer)
        txtSumRetPer.Text = CStr(TotalRetPercent)
        txtSumNetAmt.Text = CStr(TotalNetBill)
    End Sub

    ''' <summary>
    ''' The link and the image button share one update path.
    ''' </summary>
    Protected Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        ff_UpdateRecords()
    End Sub

    ''' <summary>
    ''' Updates the selected row. The closing date check runs first, then amount and retainer
    ''' percentages are recomputed. The row is written back by its GUID key, and the grid is rebound
    ''' even when the update fails. A "Modify" entry is then logged and the edit fields are reset.
    ''' </summary>
    Private Sub ff_UpdateRecords()

        If Not Session("gs_ClosingDate") Is Nothing Then
            Dim sDateVal As String
            Dim isDateFlag As Boolean
            sDateVal = gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
            isDateFlag = True
            If ddDay.SelectedValue = "DD" Or ddMonth.SelectedValue = "MM" Or ddYear.SelectedValue = "YYYY" Then
                isDateFlag = False
            End If
            If isDateFlag Then
                If Session("gs_ClosingDate").ToString.Trim <> "" Then
                    If CDate(sDateVal) <= CDate(Session("gs_ClosingDate")) Then
                        Alert.Show("Reminder Date cannot be set to a date older than the closing date.", "alert")
                        Exit Sub
                    End If
                End If
            End If
        End If

        Call ff_CalculateValues("BSDAMOUNT")
        Call ff_CalculateValues("BSDRETAINER")
        Try
            Dim sDateVal, sNow, sSQLstring As String
            Dim cn As OleDbCommand
            Dim bHasDate As Boolean = Not (ddMonth.SelectedValue = "MM" Or ddDay.SelectedValue = "DD" Or ddYear.SelectedValue = "YYYY")
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                If Not bHasDate Then
                    sDateVal = "'MM/DD/YYYY'"
                Else
                    sDateVal = "?"
                End If
                sNow = "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"

                'UPDATE STATEMENT FOR BILLING SCHEDULE DETAIL TABLE..
                sSQLstring = "UPDATE BillingScheduleDetail SET BSDAmount =" & gf_ConvertNumToUSDecimal(txtAmtEdtble.Text) & ", "
                ' The bill number typed in txtBill is written as is. Non-numeric text makes CInt
                ' throw, and the row is not updated.
                sSQLstring = sSQLstring & "BSDBillNum = " & CInt(txtBill.Text) & ", BSDPercent = " & gf_ConvertNumToUSDecimal(txtPerCntAmtEdtble.Text) & ", "
                sSQLstring = sSQLstring & IIf(sDateVal = "'MM/DD/YYYY'", "", "BSDDate =" & sDateVal & ", ")
                sSQLstring = sSQLstring & "BSDInclExp =" & CInt(chkExp.Checked) & ", BSDInclExtra =" & CInt(chkExt.Checked) & " , BSDNotes = ?, "
                sSQLstring = sSQLstring & "BSDRetainerAppliedAmt =" & gf_ConvertNumToUSDecimal(txtRetEdtble.Text.Trim) & ", BSDRetainerAppliedPerc =" & gf_ConvertNumToUSDecimal(txtPerRetAmtEdtble.Text.Trim) & ", "
                sSQLstring = sSQLstring & "BSShowNotesonInv = " & CInt(ChkShwNotes.Checked) & "," & " calc_BSDNetBill = " & gf_ConvertNumToUSDecimal(txtNetBilEdble.Text) & ", LastUpdated = " & sNow & ", ProjectID = ?"
                sSQLstring = sSQLstring & "  WHERE (BSDCounter = ?)"

            Else
                If Not bHasDate Then
                    sDateVal = "#MM/DD/YYYY#"
                Else
                    sDateVal = "?"
                End If
                sNow = "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"

                'UPDATE STATEMENT FOR BILLING SCHEDULE DETAIL TABLE..
                sSQLstring = "UPDATE BillingScheduleDetail SET BSDAmount =" & gf_ConvertNumToUSDecimal(txtAmtEdtble.Text) & ", "
                sSQLstring = sSQLstring & "BSDBillNum = " & CInt(txtBill.Text) & ", BSDPercent = " & gf_ConvertNumToUSDecimal(txtPerCntAmtEdtble.Text) & ", "
                sSQLstring = sSQLstring & IIf(sDateVal = "#MM/DD/YYYY#", "", "BSDDate =" & sDateVal & ", ")
                sSQLstring = sSQLstring & "BSDInclExp =" & CInt(chkExp.Checked) & ", BSDInclExtra =" & CInt(chkExt.Checked) & " , BSDNotes = ?, "
                sSQLstring = sSQLstring & "BSDRetainerAppliedAmt =" & gf_ConvertNumToUSDecimal(txtRetEdtble.Text.Trim) & ", BSDRetainerAppliedPerc =" & gf_ConvertNumToUSDecimal(txtPerRetAmtEdtble.Text.Trim) & ", "
                sSQLstring = sSQLstring & "BSShowNotesonInv = " & CInt(ChkShwNotes.Checked) & "," & " calc_BSDNetBill = " & gf_ConvertNumToUSDecimal(txtNetBilEdble.Text) & ", LastUpdated = " & sNow & ", ProjectID = ?"
                sSQLstring = sSQLstring & "  WHERE (BSDCounter = ?)"
            End If
            cn = New OleDbCommand
            ' Placeholders in order are date (when present), notes, project id and key, matching
            ' the order in which parameters are added below.
            cn = New OleDbCommand(sSQLstring, CType(Session("cnGlobal"), OleDbConnection))
            If bHasDate Then
                cn.Parameters.Add("@BSDDate", OleDbType.Date).Value = New DateTime(CInt(ddYear.SelectedValue), CInt(ddMonth.SelectedValue), CInt(ddDay.SelectedValue))
            End If
            cn.Parameters.Add("@BSDNotes", OleDbType.VarWChar).Value = gf_CleanString(txtBSNotesEdtble.Text.Trim)
            cn.Parameters.Add("@ProjectID", OleDbType.VarWChar).Value = txtProj.Text.Trim
            ' gridBS.SelectedItem is the row picked in gridBS_SelectedIndexChanged, and its cell
            ' 14 supplies the key.
            cn.Parameters.Add("@BSDCounter", OleDbType.Guid).Value = New Guid(gridBS.SelectedItem.Cells(14).Text.Trim)
            cn.ExecuteNonQuery()


        Catch objException As Exception
        Finally
            'Sort the grid 
            Call ff_Bindgrid()
        End Try


        WriteToEventLogFile(Session("gs_UserID").ToString, "Billing Schedule", "Modify", txtProj.Text)
        fp_NewEL()
    End Sub

    Protected Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        Call ff_UpdateRecords()

    End Sub

    ''' <summary>
    ''' Reloads the grid and clears the edit fields without changing which panel is shown.
    ''' </summary>
    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        Call ff_Bindgrid()
        Call fp_NewEL()
    End Sub

    Protected Sub lnkProjFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkProjFilter.Click
        ' The return URL is stored so the filter page can send the user back here.
        Session("ReturnURL") = "Billing/BillingSchedule.aspx"
        Response.Redirect("../Filters/FilterPageProjectBI.aspx")
    End Sub

    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' The image button and the link register the same client script, which runs
        ' LogoutNavigator when the page loads.
        Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_BillingSchedule), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Protected Sub lnkClose_Click(sender As Object, e As System.EventArgs) Handles lnkClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_BillingSchedule), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    ''' <summary>
    ''' Sorts the current project's rows by a clicked column. Only a sort expression that matches a
    ''' column's SortExpression is accepted, and any other value exits without touching the query.
    ''' Clicking the same column again flips the direction: BSDDate clicked twice gives ASC, then
    ''' DESC. A new column starts at ASC.
    ''' </summary>
    Protected Sub gridBS_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridBS.SortCommand
        Dim strSort As String
        Dim DataSetProj As DataTable
        Dim ConnectionSchd As OleDbConnection
        Dim strSQL As String
        Try
            DataSetProj = New DataTable
            Dim bKnownSort As Boolean = False
            For Each gridCol As DataGridColumn In gridBS.Columns
                If gridCol.SortExpression <> "" AndAlso gridCol.SortExpression = e.SortExpression Then
                    bKnownSort = True
                    Exit For
                End If
            Next
            If Not bKnownSort Then Exit Sub
            'Function to generate a string for the current Sort Column / Direction
            If Session("LastSortField_BS") = e.SortExpression.ToString Then
                If Session("LastSortOrder_BS") = "ASC" Then
                    strSort = e.SortExpression.ToString & " DESC"
                    Session("LastSortOrder_BS") = "DESC"
                Else
                    strSort = e.SortExpression.ToString & " ASC"
                    Session("LastSortOrder_BS") = "ASC"
                End If
            Else
                strSort = e.SortExpression.ToString & " ASC"
                Session("LastSortOrder_BS") = "ASC"
            End If
            Session("LastSortField_BS") = e.SortExpression.ToString

            strSQL = "SELECT BSDAmount, BSDBillNum, BSDBillSchedAmtPerc, BSDCounter, BSDDate, BSDInclExp, BSDInclExtra, BSDNotes, "
            strSQL = strSQL & " BSDPercent, BSDRetainerAppliedAmt, BSDRetainerAppliedPerc, BSDStatus, BSShowNotesonInv, calc_BSDNetBill, "
            strSQL = strSQL & " BillingScheduleDetail.LastUpdated AS LastUpdated, BillingScheduleDetail.ProjectID AS ProjectID, "
            strSQL = strSQL & " BillingScheduleDetail.TransactionID AS TransactionID, BillingScheduleDetail.TransNumOld AS TransNumOld, "
            strSQL = strSQL & " TransactionTable.TransactionInvBillAmt AS TransactionInvBillAmt, TransactionTable.TransactionInvNum AS TransactionInvNum "
            strSQL = strSQL & " FROM BillingScheduleDetail LEFT JOIN TransactionTable ON BillingScheduleDetail.TransactionID = TransactionTable.TransactionID "
            strSQL = strSQL & " WHERE BillingScheduleDetail.ProjectID='" & txtProj.Text.Trim.Replace("'", "''") & "' "
            strSQL = strSQL & " ORDER BY " & strSort

            ConnectionSchd = CType(Session("cnGlobal"), OleDbConnection)
            DataSetProj = gf_GetDataTable2(ConnectionSchd, strSQL)
            gridBS.DataSource = DataSetProj
            gridBS.DataBind()
            Call ff_SummaryTotals()
            ' A rebind recreates the rows, so colours and the billed-row edit lock are reapplied.
            Call fp_SetGridRowColor()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the cached project list so the autocomplete follows the new filter setting.
    ''' </summary>
    Protected Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        Call fp_FloodProjectDropDownCombos()
    End Sub

    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        ' Both print controls open the same report with identical arguments.
        Call gp_OpenReport("Billing Schedule", Session, Me.Page, True, False)
    End Sub


    Protected Sub lnkPrint_Click(sender As Object, e As System.EventArgs) Handles lnkPrint.Click
        Call gp_OpenReport("Billing Schedule", Session, Me.Page, True, False)
    End Sub

    ''' <summary>
    ''' Same sequence as cmdNew_Click: edit panel first, then reset, then rebind.
    ''' </summary>
    Protected Sub lnkNew_Click(sender As Object, e As System.EventArgs) Handles lnkNew.Click
        Call fp_HideShowControls("HIDE_GRID")
        Call fp_NewEL()
        Call ff_Bindgrid()
    End Sub


    ''' <summary>
    ''' Switches between grid mode ("HIDE_EDIT_PANEL") and edit mode ("HIDE_GRID") with CSS display,
    ''' so both panels stay in the page. Any other mode value changes nothing. Save and Update
    ''' visibility set here is later adjusted in Page_PreRender from their Enabled state.
    ''' </summary>
    Private Sub fp_HideShowControls(ByVal pMode As String)

        If pMode = "HIDE_EDIT_PANEL" Then
            'Hiding edit panel and showing the grid
            pnlEditPanel.Style.Add("display", "none")
            pnlBillSummary.Style.Add("display", "block")
            pnlGrid.Style.Add("display", "block")
            pnlGrid.Style.Add("top", "130px")
            pnlGrid.Style.Add("height", "365px")

            cmdSave.Visible = False
            lnkSave.Visible = False
            cmdUpdate.Visible = False
            lnkUpdate.Visible = False

            cmdSave.Enabled = False
            lnkSave.Enabled = False
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False

            cmdEditClose.Visible = False
            lnkEditClose.Visible = False
            cmdClose.Visible = True
            lnkClose.Visible = True

            'For rows 
            lblRows.Style.Add("display", "block")
            ddRows.Style.Add("display", "block")
            chkFilters.Style.Add("display", "block")

            ' The help topic follows the mode, and the edit mode below points at the details page.
            cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/billing_schedule.htm',false)")
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/billing_schedule.htm',false)")

        ElseIf pMode = "HIDE_GRID" Then
            'Hiding grid and showing the edit panel
            pnlEditPanel.Style.Add("display", "block")
            pnlBillSummary.Style.Add("display", "none")
            pnlGrid.Style.Add("display", "none")

            cmdSave.Visible = True
            lnkSave.Visible = True
            cmdUpdate.Visible = True
            lnkUpdate.Visible = True

            cmdEditClose.Visible = True
            lnkEditClose.Visible = True
            cmdClose.Visible = False
            lnkClose.Visible = False
            lblRows.Style.Add("display", "none")
            ddRows.Style.Add("display", "none")
            chkFilters.Style.Add("display", "none")
            cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Billing_Schedule_Details.htm',false)")
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Billing_Schedule_Details.htm',false)")

        End If
    End Sub

    ''' <summary>
    ''' Closing the edit panel returns to the grid but leaves the edit fields as they are.
    ''' </summary>
    Protected Sub cmdEditClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdEditClose.Click
        Call fp_HideShowControls("HIDE_EDIT_PANEL")
    End Sub

    Protected Sub lnkEditClose_Click(sender As Object, e As System.EventArgs) Handles lnkEditClose.Click
        Call fp_HideShowControls("HIDE_EDIT_PANEL")
    End Sub

#End Region


End Class
