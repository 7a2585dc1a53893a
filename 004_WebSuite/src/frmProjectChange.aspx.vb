' Applies one set of field changes to many Project rows at once. On the first request it fills the
' lookup lists, binds a grid of the projects the user may see, and ticks the grid rows whose IDs
' arrive in the PIDs query string. The employee, client and project group tables are kept in
' Session, where client-side type-ahead reads them by key. Save, from either the button or the
' link, runs fp_ApplyBatchChange. It validates the inputs, loads the target rows from the ticked
' grid rows or from one project group, edits each row in memory for every checked field, and
' writes them back through an OleDbCommandBuilder update. Every request first checks that the
' session is still valid and then enables saving from the session permission flag.
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Public Class frmProjectChange
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the "Project" table that GetProjects fills and binds to gridProject. A new instance
    ''' exists on each request, so the table is present only after GetProjects has run in that
    ''' request, which happens only on the first load.
    ''' </summary>
    Private f_dsProject As New DataSet

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A mismatch between the stored Session("ID") and the current session ID means this
        ' session no longer holds the login's data. Response.End stops the request after the
        ' expiry message, so none of the code below touches controls or Session values that are
        ' not set.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        gp_AddGlobalClientVar(Page)
        ' The lookups, grid and ticks are built only on the first load. On postbacks the controls
        ' keep their state from view state, and refilling them here would discard the user's
        ' selections before the Save handler reads them.
        If Not Page.IsPostBack Then
            fp_ApplyCustomLabels()

            gp_FillDateDropdowns(cmbDDMonth, cmbDDDay, cmbDDYear, False)
            gp_SetDDmonthDDdayLocation(cmbDDMonth, cmbDDDay)

            fp_FillDropDownLists()
            ' Calls the radio handler directly to start the form in "select projects" mode. The
            ' handler reads neither sender nor e, so Nothing is acceptable for both.
            optProjects_CheckedChanged(Nothing, Nothing)
            ' The raw PIDs value starts with a separator, so the stored array starts with an empty
            ' element. For example, "_P1_P2" is stored as "", "P1", "P2". A request without PIDs
            ' makes this line throw.
            ViewState("SelectedProjectIDs") = Request.QueryString("PIDs").Split("_"c)
            ' Must follow fp_FillDropDownLists, because that method calls GetProjects, which
            ' creates the grid items whose checkboxes are ticked here.
            fp_GetProjectIDsForBatchChange()
        End If
        ' Runs on every request, postbacks included, so the Save controls always follow the
        ' current value of the session permission.
        fp_SecurityCheckProject()
    End Sub

    ''' <summary>
    ''' Both Save controls lead to fp_ApplyBatchChange, so both are enabled or disabled together
    ''' from the same session value. That value is converted to Boolean by late binding.
    ''' </summary>
    Public Sub fp_SecurityCheckProject()
        cmdSave.Enabled = Session("AllowUpdate_Proj")
        lnkSave.Enabled = Session("AllowUpdate_Proj")
    End Sub

    ''' <summary>
    ''' Custom label 0 names the entity in the page title and in the project radio text. Labels 1
    ''' and 2 caption the checkboxes that control the ProjectOther1 and ProjectOther2 fields.
    ''' </summary>
    Public Sub fp_ApplyCustomLabels()

        Page.Title = Session("gs_Project_CusLabels_0") & " Batch Change"
        optProjects.Text = "Select " & Session("gs_Project_CusLabels_0") & "(s):"
        chkOther1.Text = Session("gs_Project_CusLabels_1")
        chkOther2.Text = Session("gs_Project_CusLabels_2")

    End Sub

    ''' <summary>
    ''' Builds every lookup source in a fixed order: employees and clients into Session, then the
    ''' fee schedule, budget and expense fee schedule dropdowns, contacts, project groups, the
    ''' project grid, terms and currencies, and last the client-side attributes. Each dropdown has
    ''' its own Try, so a failed dropdown query leaves only that list empty. A failure in the
    ''' employee or client query jumps to the outer empty Catch and skips everything after it,
    ''' including the grid binding and fp_ControlAttributes.
    ''' </summary>
    Public Sub fp_FillDropDownLists()
        'Fills Employee ID Data Table for the user
        Dim strSQL As String
        Dim olDadapter As OleDbDataAdapter
        Dim dsDropDownLists As New DataSet
        Dim dtDropDownList As DataTable
        'Variables strSQL,dtDropDownList,Row want to Fill in this function

        dtDropDownList = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 0, 10, Session("MaximumRecords"), True)
        Try
            ' The SQL provider joins text with + and needs COALESCE, because + with a NULL part
            ' yields NULL and would blank the whole entry. The other branch uses the & operator.
            ' Each row yields one string with the parts separated by " |. ", for example "E01 |.
            ' Smith |. Ann |.  |. Manager".
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                strSQL = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID"
            Else
                strSQL = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID"
            End If
            ' Only employees with no status or the status 'Active' are offered.
            strSQL = strSQL & " FROM Employee WHERE (  (Status IS NULL OR Status='Active')) "
            strSQL = strSQL & " ORDER BY EmployeeID;"
            ' This adapter is reused below for the client query by swapping its command text.
            olDadapter = New OleDbDataAdapter(strSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            olDadapter.Fill(dsDropDownLists, "Employee")
            ' The key "ProjChangeEmployeeID" must match the key that fp_ControlAttributes passes
            ' to GetItems for cmbEmpID.
            Session("ProjChangeEmployeeID") = dsDropDownLists.Tables("Employee")

            'Fills Client ID and Client Contact ID Data Tables for the user()
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' The plain ClientID column comes first, and the combined display string comes
                ' second as ID.
                strSQL = "SELECT Client.ClientID, Client.ClientID + ' |. ' + coalesce(ClientLName,'') + ' |. ' + coalesce(ClientFName,'') + ' |. ' +  coalesce(ClientCompany,'') + ' |. ' + coalesce(EmployeeID,'') as ID FROM Client "
            Else
                strSQL = "SELECT Client.ClientID, Client.ClientID & "" |. ""  & ClientLName & "" |. ""   & ClientFName & "" |. ""  & ClientCompany & "" |. ""  & EmployeeID  as ID  FROM Client "
            End If
            ' When security is on, employee control is not skipped and the user is not SUPERVISOR,
            ' only clients that own at least one project assigned to this user in EmployeeControl
            ' (ControlType 1) are listed. DISTINCT keeps a client with several such projects to a
            ' single row. Single quotes in the user ID are doubled before it goes into the SQL
            ' text.
            If CBool(Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
                strSQL = strSQL + "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                strSQL = strSQL + "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                strSQL = strSQL + "EmployeeControl.EmployeeID = '" & Session("gs_UserID").ToString.Replace("'", "''") & "') EC2 "
                strSQL = strSQL + "ON Project.ProjectID = EC2.ControlID) EC "
                strSQL = strSQL + "ON Client.ClientID = EC.ClientID "
            End If
            strSQL = strSQL + " WHERE (Status = 'Active'  OR Status Is Null) "
            strSQL = strSQL + " ORDER BY Client.ClientID;"
            If olDadapter Is Nothing Then
                olDadapter = New OleDbDataAdapter(strSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            Else
                olDadapter.SelectCommand.CommandText = strSQL
            End If
            olDadapter.Fill(dsDropDownLists, "Client")
            ' The key "ProjChangeClientID" must match the key that the cmbClientID type-ahead
            ' uses.
            Session("ProjChangeClientID") = dsDropDownLists.Tables("Client")
            'Fills Fee Schedule Combo Box.
            Try
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    strSQL = "SELECT FSID, FSID + ' |. ' + coalesce(FSName,'')  as myText "
                Else
                    strSQL = "SELECT FSID, FSID & "" |. ""  & FSName   as myText "
                End If
                strSQL = strSQL & " FROM FeeSchedule WHERE (status IS NULL OR status = 'Active') ORDER BY FSID;"
                dtDropDownList = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 0, 10, Session("MaximumRecords"), True)
                ' A blank row is inserted at index 0 so the dropdown opens on an empty choice,
                ' which fp_ApplyBatchChange treats as "no change". Only column 0 is set, and the
                ' other columns stay DBNull.
                Dim rowd As DataRow = dtDropDownList.NewRow
                rowd(0) = ""
                dtDropDownList.Rows.InsertAt(rowd, 0)
                cmbFeeSchd.DataSource = dtDropDownList
                cmbFeeSchd.DataBind()
            Catch ex As Exception

            Finally
                ' Clearing the local reference does not empty the dropdown, because DataBind has
                ' already copied the rows into its items.
                dtDropDownList = Nothing
            End Try
            Try
                'Fills Budget Combo Box.
                strSQL = String.Empty
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    strSQL = "SELECT BudgetID, BudgetID + ' |. ' + coalesce(BudgetGroupDesc,'')  as myText "
                Else
                    strSQL = "SELECT BudgetID, BudgetID & "" |. ""  & BudgetGroupDesc   as myText "
                End If
                ' IsEstimate = 0 leaves estimate budgets out of the list.
                strSQL = strSQL & " FROM Budget WHERE IsEstimate = 0 AND (status IS NULL OR status = 'Active') ORDER BY BudgetID;"
                dtDropDownList = Nothing
                dtDropDownList = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 0, 10, Session("MaximumRecords"), True)
                Dim rowb As DataRow = dtDropDownList.NewRow
                rowb(0) = ""
                dtDropDownList.Rows.InsertAt(rowb, 0)
                cmbBudget.DataSource = dtDropDownList
                cmbBudget.DataBind()
            Catch ex As Exception

            Finally
                dtDropDownList = Nothing
            End Try
            Try
                'Fills Expense Fee Schedule Combo Box.
                strSQL = String.Empty
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    strSQL = "SELECT FSExpID, FSExpID + ' |. ' + coalesce(FSName,'')  as myText "
                Else
                    strSQL = "SELECT FSExpID, FSExpID & "" |. ""  & FSName   as myText "
                End If
                strSQL = strSQL & " FROM FeeScheduleExp WHERE (status IS NULL OR status = 'Active') ORDER BY FSExpID;"
                dtDropDownList = Nothing
                dtDropDownList = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 0, 10, Session("MaximumRecords"), True)
                Dim row As DataRow = dtDropDownList.NewRow
                row(0) = ""
                dtDropDownList.Rows.InsertAt(row, 0)
                cmbExpFeeSchd.DataSource = dtDropDownList
                cmbExpFeeSchd.DataBind()
            Catch ex As Exception
            End Try
            Try
                'Fills Client ID and Client Contact ID Data Tables for the user(). 
                If cmbClientID.Text.Trim <> "" Then
                    fp_FillClientsContactCombo()
                End If
            Catch ex As Exception
            End Try
            fp_FillProjGroups()
            ' Binds the grid that fp_GetProjectIDsForBatchChange ticks afterwards in Page_Load.
            GetProjects()
            'Fill Terms DropDown Box
            fp_TermCurrencyCombo()
            'Fill Project Groups Drop DownBox
            fp_FillProjGroups()
            ' Must run after gp_FillDateDropdowns, because it also sets the date dropdowns to
            ' their placeholder entries.
            fp_ControlAttributes()
        Catch ex As Exception
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Lists the contacts of the client typed in cmbClientID, with a blank first row. Any failure
    ''' is swallowed, and the dropdown then keeps whatever items it had before.
    ''' </summary>
    Private Sub fp_FillClientsContactCombo()
        'Declaring variables for function fp_FillClientsContactCombo()
        Dim strSQL As String = String.Empty
        Dim dt As DataTable = Nothing
        Dim row As DataRow = Nothing

        Try
            'Fills Client Contact.
            strSQL = "SELECT CliConID FROM ClientContact WHERE ClientID = '" & cmbClientID.Text.Trim.Replace("'", "''") & "' ORDER BY CliConID;"
            dt = Nothing
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 0, 10, Session("MaximumRecords"), True)
            row = dt.NewRow
            row(0) = ""
            dt.Rows.InsertAt(row, 0)
            cmbCliConID.DataSource = dt
            cmbCliConID.DataBind()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Fills the Terms and Currency dropdowns. In both, the value field and the text field are the
    ''' same name column, so the selected value is the name itself. fp_ApplyBatchChange later looks
    ''' up TermID and CurrencyID by that name.
    ''' </summary>
    Private Sub fp_TermCurrencyCombo()
        'Declaring variables for function fp_TermCurrencyCombo()
        Dim strSQL As String = String.Empty
        Dim dt As DataTable = Nothing
        Dim row As DataRow = Nothing

        Try
            'Fills Terms DropDown.
            strSQL = "SELECT Name FROM TermsTable;"
            cboTerms.DataValueField = "Name"
            cboTerms.DataTextField = "Name"
            ' Session keys are case-insensitive, so "CnGlobal" reaches the same connection as
            ' "cnGlobal" elsewhere.
            dt = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), strSQL, 1, 10, Session("MaximumRecords"), True)
            row = dt.NewRow
            row(0) = ""
            dt.Rows.InsertAt(row, 0)
            cboTerms.DataSource = dt
            cboTerms.DataBind()
            'Fills Currency DropDown.
            strSQL = "SELECT Country FROM CurrencyMultiplier;"
            cboCurrency.DataValueField = "Country"
            cboCurrency.DataTextField = "Country"
            ' dt is reassigned for the second query. cboTerms keeps its items because DataBind
            ' already ran.
            dt = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), strSQL, 1, 10, Session("MaximumRecords"), True)
            row = dt.NewRow
            row(0) = ""
            dt.Rows.InsertAt(row, 0)
            cboCurrency.DataSource = dt
            cboCurrency.DataBind()
            ' Disposing the table after DataBind does not clear cboCurrency, because the list
            ' items are already built.
            dt.Dispose()
            dt = Nothing
            row = Nothing
        Catch ex As Exception
            dt.Dispose()
            dt = Nothing
            row = Nothing
        Finally
            strSQL = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Picks one of three queries for the grid. The first restricts to projects linked to the user
    ''' in EmployeeControl (ControlType 1). The second restricts to projects whose EmployeeID is the
    ''' user, used when the user lacks the read-all right and is not SUPERVISOR. The third returns
    ''' all projects. Each query adds a constant column SEL = 0.
    ''' </summary>
    Private Sub GetProjects()

        Dim strSQL As String
        If (CBool((Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And (Not Session("gs_UserID").ToString().ToUpper() = "SUPERVISOR")))) Then
            strSQL = "SELECT ProjectID, ProjectName, ClientID, Project.EmployeeID,0 AS SEL FROM Project "
            strSQL += " INNER JOIN EmployeeControl ON EmployeeControl.ControlID = Project.ProjectID "
            strSQL = strSQL & " WHERE EmployeeControl.ControlType=1 AND EmployeeControl.EmployeeID='" & Session("gs_UserID").ToString().Replace("'", "''") & "' "
            strSQL += " ORDER BY ProjectID ;"
        Else
            If Session("AllowReadUpdateDeleteAll_Proj") = False Then
                If Session("gs_UserID").ToString().ToUpper() <> "SUPERVISOR" Then
                    strSQL = "SELECT ProjectID, ProjectName, ClientID, EmployeeID,0 AS SEL FROM Project WHERE EmployeeID = '" & Session("gs_UserID").ToString().Replace("'", "''") & "' ORDER BY ProjectID;"
                Else
                    strSQL = "SELECT ProjectID, ProjectName, ClientID, EmployeeID,0 AS SEL FROM Project ORDER BY ProjectID;"
                End If
            Else
                strSQL = "SELECT ProjectID, ProjectName, ClientID, EmployeeID,0 AS SEL FROM Project ORDER BY ProjectID;"
            End If
        End If
        Dim olDadapter As OleDbDataAdapter = Nothing
        If olDadapter Is Nothing Then
            olDadapter = New OleDbDataAdapter(strSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
        Else
            olDadapter.SelectCommand.CommandText = strSQL
        End If
        ' Fill appends to an existing table, so a table left from an earlier call is cleared first
        ' to avoid duplicate grid rows.
        If f_dsProject.Tables("Project") IsNot Nothing Then
            f_dsProject.Tables("Project").Clear()
        End If
        olDadapter.Fill(f_dsProject, "Project")
        gridProject.DataSource = Nothing
        gridProject.DataSource = f_dsProject.Tables("Project")
        ' Other methods rely on the grid layout: cell 1 shows ProjectID, and cell 0 holds the
        ' selection CheckBox at Controls(1). fp_GetProjectIDsForBatchChange and
        ' fp_ApplyBatchChange both read these positions.
        gridProject.DataBind()

    End Sub

    ''' <summary>
    ''' Removes the leading separator and splits the rest. For example, "_P1_P2" gives "P1", "P2",
    ''' the count 2 and the text "2 Selected", and then ticks each grid row whose cell 1 text
    ''' exactly matches one of the IDs. A value of "_" gives one empty ID and "1 Selected". An empty
    ''' PIDs value makes Remove throw.
    ''' </summary>
    Private Sub fp_GetProjectIDsForBatchChange()
        Dim strProjIDs As String
        strProjIDs = Request.QueryString("PIDs")
        strProjIDs = strProjIDs.Remove(0, 1)
        Dim strArrProjIDs() As String = strProjIDs.Split("_"c)
        ' The hidden field carries the count of IDs to the browser.
        CountHiddenField.Value = strArrProjIDs.Length
        ' fp_ApplyBatchChange checks this text box for emptiness, and "N Selected" is never empty
        ' once set.
        txtSelectProj.Text = Convert.ToString(strArrProjIDs.Length) + " Selected"

        ' Every ID is compared with every grid row, so the work grows with the number of IDs times
        ' the number of rows.
        For intrPID As Integer = 0 To strArrProjIDs.Length - 1
            For intCount As Integer = 0 To gridProject.Items.Count - 1
                If strArrProjIDs(intrPID) = gridProject.Items(intCount).Cells(1).Text Then
                    DirectCast(gridProject.Items(intCount).Cells(0).Controls(1), CheckBox).Checked = True
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Caches the project groups in Session under the key that the txtProjGroups type-ahead reads.
    ''' Each ID string has the form "PGID |. PGNAME |. flag". The SQL branch normalises IsInActive
    ''' to '-1' or '0' with CASE, and the other branch appends the raw value. If the query fails,
    ''' the earlier Session entry stays in place.
    ''' </summary>
    Private Sub fp_FillProjGroups()

        Dim oDt As DataTable
        Dim strSQL As String = String.Empty
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            strSQL = "SELECT  PGID + ' |. ' +coalesce(PGNAME,'') + ' |. ' + (CASE WHEN ProjectGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, PGNAME AS NAME from ProjectGroup ;"
        Else
            strSQL = "SELECT  PGID & "" |. ""  & PGNAME& "" |. ""  & IsInActive AS ID, PGNAME AS NAME from ProjectGroup ;"
        End If
        Try
            'Connects values to diffrent fields of the datatable oDt
            oDt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 0, 100, Session("MaximumRecords"), False)
            Session("ProjChangeProjGroupData") = oDt
        Catch ex As Exception
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Wires the browser-side behaviour. The three type-ahead boxes call GetItems with the Session
    ''' key of their cached table and hide the match list on blur. The browser's own autocomplete is
    ''' turned off so it does not cover that list. The list icons open pop-up pickers that write
    ''' back into the named text box.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        ' Returning false from onclick cancels the postback that the help button would otherwise
        ' submit.
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/project_batch_change.htm',false);return false;")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/project_batch_change.htm',false);return false;")
        imgListGroups.Attributes.Add("OnClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=9&ReqObj=0&reqtextbxName=txtProjGroups&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        imgListEmpID.Attributes.Add("OnClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=cmbEmpID&flts=False','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        ' The session flag for skipping employee control is passed to the client picker in its
        ' query string.
        imgListClientID.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=5&ReqObj=&reqtextbxName=cmbClientID&flts=True&ShowActiveClientsOnly=yes&SkipEmployeeControl=" & Session("giProject_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        txtProjGroups.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'ProjChangeProjGroupData',true)")
        txtProjGroups.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjGroups')")
        txtProjGroups.Attributes.Add("autocomplete", "off")
        cmbEmpID.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'ProjChangeEmployeeID',true);skipWarning=true;")
        cmbEmpID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','cmbEmpID');")
        cmbEmpID.Attributes.Add("autocomplete", "off")
        cmbClientID.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'ProjChangeClientID',true);skipWarning=true;")
        cmbClientID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','cmbClientID')")
        cmbClientID.Attributes.Add("autocomplete", "off")
        cmbDDDay.Attributes.Add("onchange", "javascript:validateDates2('cmbDDDay', 'cmbDDMonth', 'cmbDDYear')")
        cmbDDMonth.Attributes.Add("onchange", "javascript:validateDates2('cmbDDDay', 'cmbDDMonth', 'cmbDDYear')")
        cmbDDYear.Attributes.Add("onchange", "javascript:validateDates2('cmbDDDay', 'cmbDDMonth', 'cmbDDYear')")
        ' The placeholder values set here matter on save: if any of the three date parts is still
        ' a placeholder, fp_ApplyBatchChange writes DBNull into DueDate.
        cmbDDDay.SelectedValue = "DD"
        cmbDDMonth.SelectedValue = "MM"
        cmbDDYear.SelectedValue = "YYYY"
        txtContractAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        ' The browser resets a negative contract amount to 0 before calling fp_contractAmt. The
        ' server checks the amount again in Validate_txtContAmt and in fp_ApplyBatchChange.
        txtContractAmt.Attributes.Add("onblur", "javascript:if (parseFloat(document.getElementById('txtContractAmt').value) < 0) {document.getElementById('txtContractAmt').value=0;} fp_contractAmt();")
        txtMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")
        txtMST.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtMST.Attributes.Add("onblur", "javascript:RatesEdited('txtMST')")
        txtMET.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtMET.Attributes.Add("onblur", "javascript:RatesEdited('txtMET')")
        txtOther1.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtOther2.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtPerComp.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtPerComp.Attributes.Add("onblur", "javascript:RatesEdited('txtPerComp')")
        txtRecrAmt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtRecrAmt.Attributes.Add("onblur", "javascript:RatesEdited('txtRecrAmt')")
        'Close Button
        cmdClose.Attributes.Add("onclick", "javascript:window.close();")
        lnkClose.Attributes.Add("onclick", "javascript:window.close();")
        'Close Button ends here
        cmdBrowseInv.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtInvFile');")
        cmdBrowseJoint.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtJointFile');")
        cmdBrowseStat.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../FolderList.aspx?frm=Statements&txtBox=txtStatFile&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseMI.Attributes.Add("onclick", "javascript:openInvoiceTemplate('txtMIFile');")
        ' Focus and blur on each template path box call chkAutoChk with the checkbox that decides
        ' whether fp_ApplyBatchChange applies that template.
        txtMIFile.Attributes.Add("onfocus", "javascript:chkAutoChk(this,ddMIType)")
        txtMIFile.Attributes.Add("onblur", "javascript:chkAutoChk(this,ddMIType)")
        txtStatFile.Attributes.Add("onfocus", "javascript:chkAutoChk(this,ddStatType)")
        txtStatFile.Attributes.Add("onblur", "javascript:chkAutoChk(this,ddStatType)")
        txtJointFile.Attributes.Add("onfocus", "javascript:chkAutoChk(this,ddJointType)")
        txtJointFile.Attributes.Add("onblur", "javascript:chkAutoChk(this,ddJointType)")
        txtInvFile.Attributes.Add("onfocus", "javascript:chkAutoChk(this,ddInvType)")
        txtInvFile.Attributes.Add("onblur", "javascript:chkAutoChk(this,ddInvType)")
    End Sub

    ''' <summary>
    ''' Switches to project-group mode. Both radios are set explicitly so they always act as a pair.
    ''' fp_ApplyBatchChange takes its group branch whenever optProjects is not checked.
    ''' </summary>
    Protected Sub optPG_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPG.CheckedChanged
        txtSelectProj.Enabled = False
        Image1.Enabled = False
        txtProjGroups.Enabled = True
        imgListGroups.Visible = True
        txtProjGroups.BackColor = System.Drawing.Color.White
        optPG.Checked = True
        optProjects.Checked = False
    End Sub

    ''' <summary>
    ''' Switches to explicit-project mode. It is the default, because Page_Load calls this handler
    ''' on the first request.
    ''' </summary>
    Protected Sub optProjects_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optProjects.CheckedChanged
        txtProjGroups.Enabled = False
        Image1.Enabled = True
        txtSelectProj.Enabled = True
        imgListGroups.Visible = False
        txtSelectProj.BackColor = System.Drawing.Color.White
        optProjects.Checked = True
        optPG.Checked = False

    End Sub

    ''' <summary>
    ''' Returns False only for a change into or out of "Archived". Current "Active" to new "Closed"
    ''' gives True. "Archived" to "Active" gives False. "Active" to "Archived" gives False. Any
    ''' status to the same status gives True. The caller passes "" for a DBNull status, so a project
    ''' with no status can take any status except "Archived".
    ''' </summary>
    Private Function Validate_cmbProjStatus(ByVal strStatus As String) As Boolean

        Validate_cmbProjStatus = True
        If cmbProjStatus.Text = strStatus Then
            Validate_cmbProjStatus = True
        ElseIf cmbProjStatus.Text = "Archived" Then
            Validate_cmbProjStatus = False
        ElseIf strStatus = "Archived" Then
            Validate_cmbProjStatus = False
        End If

    End Function
    Private Function Validate_txtContAmt() As Boolean
        If txtContractAmt.Text.Trim = "" Then
            Return True
        End If
        Dim Cancel As Boolean = False
        Try
            If CDec(txtContractAmt.Text.Trim) < 0 Then
                Alert.Show("You need to specify a contract amount greater than zero.", "alert")
            Else
                txtContractAmt.Text = FormatCurrency(txtContractAmt.Text.Trim, Session("No_Decimals"))
                Cancel = True
            End If
        Catch ex As System.OverflowException
            Alert.Show("Value is too large.", "alert")

        Catch
            Alert.Show("Value is not Valid.", "alert")
        End Try
        If Cancel = False Then
            txtContractAmt.Focus()
        End If
        Return Cancel
    End Function

    ''' <summary>
    ''' Validates in this order: a selection exists, the contract amount, the contract type against
    ''' the amount, and the recurring fields. Each failure registers one alert and exits before any
    ''' data is read. After that it loads the target Project rows, edits each one, and sends all
    ''' edits in a single adapter Update.
    ''' </summary>
    Private Sub fp_ApplyBatchChange()
        'Declaring Variables
        Dim oleDadapter As OleDbDataAdapter = Nothing
        Dim blnStatus As Boolean
        Dim strErr As String
        If optProjects.Checked = True Then
            If txtSelectProj.Text = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(frmProjectChange), "Alert Message", "<script language=Javascript> alert('Please select Project to be changed.' ); </script>")
                Exit Sub
            End If
        End If
        If optPG.Checked = True Then
            If txtProjGroups.Text.Trim = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(frmProjectChange), "Alert Message", "<script language=Javascript> alert('Please select Project Group to be changed.' ); </script>")
                Exit Sub
            End If
        End If
        ' This check runs before Validate_txtContAmt reformats the amount. Here only a blank box
        ' or the literal "0" is rejected, while "0.00" reaches the formatter.
        If chkContAmt.Checked = True And (txtContractAmt.Text = "0" Or txtContractAmt.Text.Trim = "") Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmProjectChange), "Alert Message", "<script language=Javascript> alert('Contract Amount cannot be set to zero.' ); </script>")
            txtContractAmt.Focus()
            Exit Sub
        End If
        ' Besides validating, this call reformats the amount as currency. Later comparisons and
        ' CDec therefore see the formatted text.
        If Validate_txtContAmt() = False Then
            Exit Sub
        End If
        If chkConType.Checked = True And (cmbContType.Text.Trim <> "Recurring" And cmbContType.Text.Trim <> "Hourly" And cmbContType.Text.Trim <> "Marketing" And cmbContType.Text.Trim <> "Overhead" And cmbContType.Text.Trim <> "Recurring + Expense" And cmbContType.Text.Trim <> "Cost + Percentage") And (txtContractAmt.Text.Trim = "" Or txtContractAmt.Text.Trim = "0" Or txtContractAmt.Text.Trim = FormatCurrency("0", Session("No_Decimals"))) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmProjectChange), "Alert Message", "<script language=Javascript> alert('You need to specify a contract amount greater than zero.' ); </script>")
            Exit Sub
        End If
        ' StartsWith("Recurring") covers both "Recurring" and "Recurring + Expense". Both
        ' recurring checkboxes must be ticked and both values filled. When both values are blank,
        ' txtRecrAmt receives focus last and keeps it.
        If chkConType.Checked = True And cmbContType.Text.Trim.StartsWith("Recurring") AndAlso (chkRecrrFreq.Checked = False Or cmbRecrFreq.Text = "" Or txtRecrAmt.Text = "" Or chkRecrrAmt.Checked = False) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmProjectChange), "Alert Message", "<script language=Javascript> alert('For Recurring Projects you need to specify frequency and recurring amount.' ); </script>")
            If cmbRecrFreq.Text = String.Empty Then
                cmbRecrFreq.Focus()
            End If
            If txtRecrAmt.Text = String.Empty Then
                txtRecrAmt.Focus()
            End If
            Exit Sub
        End If
        'Declaring Variables
        Dim Msg As String = ""
        Dim strSQL As New System.Text.StringBuilder
        Dim dt As New DataTable
        Dim i As Integer
        Dim AllProjects As Boolean = True
        Image1.Focus()
        Dim CBC As OleDbCommandBuilder
        Dim cmd As OleDbCommand
        Dim DueDate As DateTime
        Dim selectParamValues As New System.Collections.Generic.List(Of String)

        Try
            ' In project mode, each ticked grid row adds a quoted ID with its quotes doubled, and
            ' the trailing comma is cut off. Ticked rows P1 and P2 give "SELECT Project.* FROM
            ' Project WHERE ProjectID IN('P1','P2')".
            strSQL.Append("SELECT Project.* FROM Project WHERE ProjectID IN(")
            If optProjects.Checked = True Then
                For i = 0 To gridProject.Items.Count - 1
                    If DirectCast(gridProject.Items(i).Cells(0).Controls(1), CheckBox).Checked = True Then
                        strSQL.Append("'" & gridProject.Items(i).Cells(1).Text.Replace("'", "''") & "',")
                    End If
                Next
                Msg = strSQL.ToString.Substring(0, strSQL.ToString.Length - 1) & ")"

            Else
                ' In group mode, a subquery is appended inside the same IN(, giving "... IN(SELECT
                ' ProjectGroupDetail.ProjectID FROM ProjectGroupDetail WHERE
                ' (ProjectGroupDetail.PGID IN(?)))". The three closing brackets close the PGID
                ' list, the WHERE and the outer IN. The group box text is bound as one parameter,
                ' so one group is changed per save.
                strSQL.Append("SELECT ProjectGroupDetail.ProjectID")
                strSQL.Append(" FROM ProjectGroupDetail")
                If AllProjects = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    strSQL.Append(" INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = ?) EC ")
                    strSQL.Append("ON ProjectGroupDetail.ProjectID = EC.ControlID ")
                    selectParamValues.Add(Session("gs_UserID").ToString)
                End If
                strSQL.Append(" WHERE (ProjectGroupDetail.PGID IN(?)))")
                selectParamValues.Add(txtProjGroups.Text)
                Msg = strSQL.ToString
            End If
            oleDadapter = New OleDbDataAdapter(Msg, CType(Session("cnGlobal"), OleDbConnection))
            ' OLE DB parameters are positional, so the values must be added in the order their ?
            ' markers appear in Msg.
            For Each paramValue As String In selectParamValues
                oleDadapter.SelectCommand.Parameters.AddWithValue("?", paramValue)
            Next
            ' The builder derives the UPDATE from "SELECT Project.*", which requires the Project
            ' key among the returned columns. With OverwriteChanges, the WHERE clause matches only
            ' on the key, so these edits replace whatever is stored. The brackets quote column
            ' names.
            CBC = New OleDbCommandBuilder(oleDadapter)
            CBC.ConflictOption = ConflictOption.OverwriteChanges
            oleDadapter.SelectCommand.CommandText = Msg
            CBC.QuotePrefix = "["
            CBC.QuoteSuffix = "]"
            oleDadapter.Fill(dt)
            cmd = New OleDbCommand
            cmd.Connection = CType(Session("cnGlobal"), OleDbConnection)

            ' Edits stay in memory until the Update after the loop, with two exceptions. The
            ' TimeEntry name update and the event-log entry run immediately for each row, so they
            ' have already happened if a later row or the Update fails.
            For i = 0 To dt.Rows.Count - 1

                If chkProjStatus.Checked = True And cmbProjStatus.Text <> "" Then
                    ' blnStatus limits the archived-status alert to one per save, even though
                    ' every such project keeps its old status.
                    If Validate_cmbProjStatus(IIf(IsDBNull(dt.Rows(i).Item("ProjectStatus")) = True, "", dt.Rows(i).Item("ProjectStatus"))) = False Then
                        If blnStatus = False Then
                            strErr = "In One or More Projects you have changed the status either" & vbLf
                            strErr = strErr & "from 'Archived' to Other Status or Vice Versa." & vbLf
                            strErr = strErr & "This is automatically done by Archive utility." & vbLf
                            strErr = strErr & "This change was not applied"
                            Page.ClientScript.RegisterClientScriptBlock(GetType(frmProjectChange), "Alert Message", "<script language=Javascript> alert('" & HttpUtility.JavaScriptStringEncode(strErr) & "' ); </script>")
                            blnStatus = True
                        End If
                    Else
                        dt.Rows(i).Item("ProjectStatus") = cmbProjStatus.Text.Trim
                    End If
                End If
                If chkContAmt.Checked = True And txtContractAmt.Text <> "" Then
                    ' The currency-formatted text from Validate_txtContAmt is parsed back with
                    ' CDec, and the same value goes to both amount columns.
                    dt.Rows(i).Item("ProjectConAmt") = CDec(txtContractAmt.Text.Trim)
                    dt.Rows(i).Item("ContractLaborAmount") = CDec(txtContractAmt.Text.Trim)
                End If
                If chkConType.Checked = True And cmbContType.Text <> "" Then
                    dt.Rows(i).Item("ProjectConType") = cmbContType.Text.Trim
                End If
                If chkFeeSchd.Checked = True And cmbFeeSchd.Text <> "" Then
                    dt.Rows(i).Item("FSID") = cmbFeeSchd.Text.Trim
                End If
                If chkExpFeeSchd.Checked = True And cmbExpFeeSchd.Text <> "" Then
                    dt.Rows(i).Item("FSExpID") = cmbExpFeeSchd.Text.Trim
                End If
                If chkBudID.Checked = True And cmbBudget.Text <> "" Then
                    dt.Rows(i).Item("BudgetID") = cmbBudget.Text.Trim
                End If
                ' A new project name is also written straight into the project's TimeEntry rows
                ' through a separate query, with quotes doubled in both the name and the ID.
                If chkName.Checked = True And txtName.Text <> "" Then
                    dt.Rows(i).Item("ProjectName") = txtName.Text.Trim
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "UPDATE TimeEntry SET ProjectName = '" & txtName.Text.Trim.Replace("'", "''") & "' WHERE ProjectID = '" & dt.Rows(i).Item("ProjectID").ToString.Replace("'", "''") & "';")
                End If
                ' Saving while any date part is still a placeholder writes DBNull into DueDate
                ' whether or not ChkDue is ticked. A complete date is applied only when ChkDue is
                ' ticked.
                If cmbDDMonth.SelectedValue = "MM" Or cmbDDDay.SelectedValue = "DD" Or cmbDDYear.SelectedValue = "YYYY" Then
                    dt.Rows(i).Item("DueDate") = DBNull.Value
                Else
                    If ChkDue.Checked = True Then
                        DueDate = CDate(gf_ConvertDateToString(cmbDDDay.SelectedValue, cmbDDMonth.SelectedValue, cmbDDYear.SelectedValue))
                        dt.Rows(i).Item("DueDate") = DueDate
                    End If
                End If
                ' "Append Bottom" adds the new text after the existing memo, and "Overwrite"
                ' replaces it. Any other choice puts the new text first. With existing "A" and new
                ' "B" these give "A B", "B" and "B A". A DBNull memo becomes "" here, so "Append
                ' Bottom" gives " B".
                If chkMemo.Checked = True And txtMemo.Text <> "" Then
                    Dim strProjectMemo As String = ""
                    strProjectMemo = Convert.ToString(dt.Rows(i).Item("ProjectMemo"))
                    If MemoTextOptions.SelectedItem.Text = "Append Bottom" Then
                        strProjectMemo = strProjectMemo & " " & txtMemo.Text.Trim
                        dt.Rows(i).Item("ProjectMemo") = strProjectMemo
                    ElseIf MemoTextOptions.SelectedItem.Text = "Overwrite" Then
                        dt.Rows(i).Item("ProjectMemo") = txtMemo.Text.Trim
                    Else
                        strProjectMemo = txtMemo.Text.Trim + " " + strProjectMemo
                        dt.Rows(i).Item("ProjectMemo") = strProjectMemo
                    End If
                End If
                If chkContact.Checked = True And cmbCliConID.Text.Trim <> "" Then
                    dt.Rows(i).Item("CliConID") = cmbCliConID.Text.Trim
                End If
                ' CInt(True) is -1 in VB, so each ticked flag below stores -1. chkUnPostEL drives
                ' both PreventTEEL and PreventEL.
                If chkSkipTEEval.Checked = True Then
                    dt.Rows(i).Item("SkipTEEval") = CInt(chkSkipTEEval.Checked)
                End If
                If chkSkipELEval.Checked = True Then
                    dt.Rows(i).Item("SkipELEval") = CInt(chkSkipELEval.Checked)
                End If
                If chkStopatLimit.Checked = True Then
                    dt.Rows(i).Item("StopatLimit") = CInt(chkStopatLimit.Checked)
                End If
                If chkACRateSwitch.Checked = True Then
                    dt.Rows(i).Item("ACRateSwitch") = CInt(chkACRateSwitch.Checked)
                End If
                If chkUseEmpfromBudg.Checked = True Then
                    dt.Rows(i).Item("Use_EmpfromBudgetOnly") = CInt(chkUseEmpfromBudg.Checked)
                End If
                If chkUse_ACfromBudgetOnly.Checked = True Then
                    dt.Rows(i).Item("Use_ACfromBudgetOnly") = CInt(chkUse_ACfromBudgetOnly.Checked)
                End If
                If chkUse_ECfromBudgetOnly.Checked = True Then
                    dt.Rows(i).Item("Use_ECfromBudgetOnly") = CInt(chkUse_ECfromBudgetOnly.Checked)
                End If
                If chkJointInv.Checked = True Then
                    dt.Rows(i).Item("Joint_Invoice") = CInt(chkJointInv.Checked)
                End If
                If chkInvoiceEmail.Checked = True Then
                    dt.Rows(i).Item("Email_Invoice") = CInt(chkInvoiceEmail.Checked)
                End If
                If chkUnPostEL.Checked = True Then
                    dt.Rows(i).Item("PreventTEEL") = CInt(chkUnPostEL.Checked)
                End If
                If chkautoappTE.Checked = True Then
                    dt.Rows(i).Item("AutoApproveTE") = CInt(chkautoappTE.Checked)
                End If
                If chkautoappEL.Checked = True Then
                    dt.Rows(i).Item("AutoApproveEL") = CInt(chkautoappEL.Checked)
                End If
                If chkTEMemoRequired.Checked = True Then
                    dt.Rows(i).Item("TEMemoRequired") = CInt(chkTEMemoRequired.Checked)
                End If
                If chkELMemoRequired.Checked = True Then
                    dt.Rows(i).Item("ELMemoRequired") = CInt(chkELMemoRequired.Checked)
                End If
                If chkUnPostEL.Checked = True Then
                    dt.Rows(i).Item("PreventEL") = CInt(chkUnPostEL.Checked)
                End If
                If ChkShowAccountSummaryOnInvoices.Checked = True Then
                    dt.Rows(i).Item("ShowACTSummary") = CInt(ChkShowAccountSummaryOnInvoices.Checked)
                End If
                If chkShowGSTOnInvoices.Checked = True Then
                    dt.Rows(i).Item("ShowGST") = CInt(chkShowGSTOnInvoices.Checked)
                End If
                ' These blocks pair with the ones above, so each of these flags is written for
                ' every selected project: -1 when ticked and 0 when not. No state leaves a flag
                ' unchanged.
                If chkSkipTEEval.Checked = False Then
                    dt.Rows(i).Item("SkipTEEval") = 0
                End If
                If chkSkipELEval.Checked = False Then
                    dt.Rows(i).Item("SkipELEval") = 0
                End If
                If chkStopatLimit.Checked = False Then
                    dt.Rows(i).Item("StopatLimit") = 0
                End If
                If chkACRateSwitch.Checked = False Then
                    dt.Rows(i).Item("ACRateSwitch") = 0
                End If
                If chkUseEmpfromBudg.Checked = False Then
                    dt.Rows(i).Item("Use_EmpfromBudgetOnly") = 0
                End If
                If chkUse_ACfromBudgetOnly.Checked = False Then
                    dt.Rows(i).Item("Use_ACfromBudgetOnly") = 0
                End If
                If chkUse_ECfromBudgetOnly.Checked = False Then
                    dt.Rows(i).Item("Use_ECfromBudgetOnly") = 0
                End If
                If chkJointInv.Checked = False Then
                    dt.Rows(i).Item("Joint_Invoice") = 0
                End If
                If chkInvoiceEmail.Checked = False Then
                    dt.Rows(i).Item("Email_Invoice") = 0
                End If
                If chkUnPostEL.Checked = False Then
                    dt.Rows(i).Item("PreventTEEL") = 0
                End If
                If chkautoappTE.Checked = False Then
                    dt.Rows(i).Item("AutoApproveTE") = 0
                End If
                If chkautoappEL.Checked = False Then
                    dt.Rows(i).Item("AutoApproveEL") = 0
                End If
                If chkTEMemoRequired.Checked = False Then
                    dt.Rows(i).Item("TEMemoRequired") = 0
                End If
                If chkELMemoRequired.Checked = False Then
                    dt.Rows(i).Item("ELMemoRequired") = 0
                End If
                If chkUnPostEL.Checked = False Then
                    dt.Rows(i).Item("PreventEL") = 0
                End If
                If ChkShowAccountSummaryOnInvoices.Checked = False Then
                    dt.Rows(i).Item("ShowACTSummary") = 0
                End If
                If chkShowGSTOnInvoices.Checked = False Then
                    dt.Rows(i).Item("ShowGST") = 0
                End If
                ' These flags are written for every project without any opt-in checkbox. Each gets
                ' -1 when its box is ticked and 0 otherwise.
                dt.Rows(i).Item("ProjectControlOff") = CInt(ChkPCOff.Checked)
                dt.Rows(i).Item("UseProjectMemoOnInv") = CInt(chkProjectMemo.Checked)
                dt.Rows(i).Item("AlwaysInBR") = CInt(chkAlwaysShowBR.Checked) 'Also known as Always Bill All Items flag in Project form
                dt.Rows(i).Item("StopatCtrlHrs") = CInt(chkCtrlHrs.Checked)
                dt.Rows(i).Item("StopatCtrlExp") = CInt(chkCtrlUnits.Checked)
                dt.Rows(i).Item("NoTax") = CInt(chkTaxExempted.Checked) 'ChkTaxExempted
                dt.Rows(i).Item("MSTNoItemTax") = CInt(chkMSTExcServiceTax.Checked)
                dt.Rows(i).Item("METNoItemTax") = CInt(chkMETExcExpenseTax.Checked) 'This field is new and added to the table
                dt.Rows(i).Item("ExpPartofContract") = CInt(chkExpensePartOfContract.Checked) 'Also known as Items Meet Contract flag in INV
                ' The tax values and percent complete are assigned as text, and the DataTable
                ' converts them to the column type. Input that cannot be converted throws, and the
                ' Catch then ends the whole batch before Update.
                If chkMST.Checked = True And txtMST.Text <> "" Then
                    dt.Rows(i).Item("MainServiceTax") = txtMST.Text.Trim
                End If
                If chkMET.Checked = True And txtMET.Text <> "" Then
                    dt.Rows(i).Item("MainExpenseTax") = txtMET.Text.Trim 'This field is new and added to the table
                End If
                If chkRecrrAmt.Checked = True And txtRecrAmt.Text <> "" Then
                    ' CDbl on text that is not numeric throws, and the whole batch ends in the
                    ' Catch without saving any rows.
                    dt.Rows(i).Item("ProjectBillSchedRecurrAmt") = CDbl(txtRecrAmt.Text)
                End If
                If chkRecrrFreq.Checked = True And cmbRecrFreq.Text <> "" Then
                    dt.Rows(i).Item("ProjectBillSchedFreq") = cmbRecrFreq.Text.Trim
                End If
                If chkExstPerComp.Checked = True And txtPerComp.Text <> "" Then
                    dt.Rows(i).Item("PercentComplete") = txtPerComp.Text.Trim
                End If
                If chkClientId.Checked = True And cmbClientID.Text <> "" Then
                    dt.Rows(i).Item("ClientID") = cmbClientID.Text.Trim
                End If
                If chkProjMang.Checked = True And cmbEmpID.Text <> "" Then
                    dt.Rows(i).Item("EmployeeID") = cmbEmpID.Text.Trim
                End If
                If chkOther1.Checked = True And txtOther1.Text <> "" Then
                    dt.Rows(i).Item("ProjectOther1") = txtOther1.Text.Trim
                End If
                If chkOther2.Checked = True And txtOther2.Text <> "" Then
                    dt.Rows(i).Item("ProjectOther2") = txtOther2.Text.Trim
                End If
                If chkTerm.Checked = True And cboTerms.Text <> "" Then
                    ' TermID is looked up by the selected name. The query runs again for every
                    ' project and returns the same value each time.
                    Msg = "Select TermID from TermsTable where Name = '" & cboTerms.SelectedValue.Replace("'", "''") & "'"
                    Dim cmdTerms As New OleDbCommand(Msg, CType(Session("cnGlobal"), OleDbConnection))
                    dt.Rows(i).Item("TermID") = cmdTerms.ExecuteScalar
                End If
                If chkCurrency.Checked = True And cboCurrency.Text <> "" Then
                    Msg = "SELECT CurrencyID FROM CurrencyMultiplier WHERE Country = '" & cboCurrency.Text.Replace("'", "''") & "'"
                    Dim cmdCurrency As New OleDbCommand(Msg, CType(Session("cnGlobal"), OleDbConnection))
                    Dim indiaId As Guid
                    Dim CID As Object
                    ' ExecuteScalar returns Nothing when no country matches, and a new Guid value
                    ' is then used. The Guid is stored as text wrapped in braces, and both
                    ' provider branches do the same.
                    CID = cmdCurrency.ExecuteScalar
                    If CID Is Nothing Then
                        indiaId = New Guid
                    Else
                        indiaId = CType(CID, Guid)
                    End If
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        dt.Rows(i).Item("CurrencyID") = "{" & indiaId.ToString & "}"
                    Else
                        dt.Rows(i).Item("CurrencyID") = "{" & indiaId.ToString & "}"
                    End If
                End If
                'Invoice_Type
                If ddInvType.Checked = True Then
                    If txtInvFile.Text.Trim <> "" Then
                        dt.Rows(i).Item("ProjectInvoiceFile") = gf_ValidateConstraints(gf_CleanString(txtInvFile.Text), "String")
                    Else
                        txtInvFile.Text = gf_GetDefaultInvoices(cmbContType.SelectedValue.ToString, False)
                    End If
                End If
                'Manual_Invoice_Type
                If ddMIType.Checked = True Then
                    If txtMIFile.Text.Trim = "" Then
                        txtMIFile.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_MANUALINV", "Manual Invoices\Manual Invoice.rpc", False, "")
                    Else
                        dt.Rows(i).Item("ProjectMIFile") = gf_ValidateConstraints(gf_CleanString(txtMIFile.Text), "String")
                    End If
                End If
                'Join_Invoice_Type
                If ddJointType.Checked = True Then
                    If txtJointFile.Text.Trim = "" Then
                        txtJointFile.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_JOINTINV", "Joint Invoices\Joint Invoice.rpc", False, "")
                    Else
                        dt.Rows(i).Item("ProjectJointInvFile") = gf_ValidateConstraints(gf_CleanString(txtJointFile.Text), "String")
                    End If
                End If
                'Statement_Type
                If ddStatType.Checked = True Then
                    If txtStatFile.Text.Trim = "" Then
                        txtStatFile.Text = "Billing\Statement(by project).rpt"
                    Else
                        dt.Rows(i).Item("ProjectStatementFile") = gf_ValidateConstraints(gf_CleanString(txtStatFile.Text), "String")
                    End If
                End If
                ' One "Modify" log entry is written per project before the Update, so an entry
                ' exists even if the Update later fails.
                WriteToEventLogFile(Session("gs_UserID").ToString, "Project", "Modify", dt.Rows(i).Item("ProjectID"))
            Next
            ' The UPDATE command is generated after the edits and then applied to the rows that
            ' have changed in dt.
            oleDadapter.UpdateCommand = CBC.GetUpdateCommand()
            oleDadapter.Update(dt)
            Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodesBatchChange), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Changes applied successfully','MID'); </script>")

        Catch ex As Exception
            ' Every failure, whether a conversion, a lookup or the Update itself, ends here with a
            ' logged exception and a generic alert. The success message is registered only when
            ' the Update completes.
            gp_ExceptionHandler(ex)
            Alert.Show("An Unknown Error Occurred while applying the changes.Please contact technical support for assistance", "alert")
        End Try

    End Sub

    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_ApplyBatchChange()
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ' The link reuses the button handler, so both controls run the same save path. The handler
        ' reads neither of its arguments.
        cmdSave_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Reloads the contact dropdown for the newly entered client. When the box is blank, the
    ''' previous contact list is left as it is.
    ''' </summary>
    Protected Sub cmbClientID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbClientID.TextChanged
        If cmbClientID.Text.Trim <> "" Then
            fp_FillClientsContactCombo()
        End If
    End Sub
End Class
