' Maintains expense code records on a web page that has a list grid and a data-entry panel. Field
' values are held in Session keys named after their text boxes, so the loading, saving and
' clearing steps all read and write one shared set of keys. "New" resets those keys, shows the
' entry panel and sets the mode. "Save" runs its checks in turn (required fields, a composite ID,
' duplicate ID, custom fields), inserts one Expense row built from the session values, then
' refills the grid and prepares the form for another entry. "Close" clears the keys and sends a
' script to the browser. Each image button has a link twin that takes the same path.
Partial Class ExpenseCodes
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Its ValidateOtherFieldsForTypes result decides whether fp_SaveRecord may go on to the
    ''' insert.
    ''' </summary>
    Dim objCustomUIExpense As clsCustomFields

    ''' <summary>
    ''' The controls are declared WithEvents so the Handles clauses below can bind to them; image
    ''' and link buttons come in pairs that share one action.
    ''' </summary>
    Protected WithEvents pnlTB As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents cmdNew As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNew As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents chk_Status As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents gridExp As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents pnlDataEntry As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents cmdNext As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNext As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrevious As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrevious As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents txtExpCost As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExpSub As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExpDesc As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExpenseDefaultGroup As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TxtOther1 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TxtOther2 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TxtOther3 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExpMemo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExpCode As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExpMark As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExpTax1 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExpTax2 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExpTax3 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExpPurchaseTax As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkExpProd As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkExpInActive As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkExpRem As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkExpBillable As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtExpID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents pnlTBNew As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents cmdLinkFile As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAttachFiles As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdGroup As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkGroup As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdUpdate As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkUpdate As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSave As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdAddNew As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAddNew As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdCancel As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkCancel As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents imgCover As Global.System.Web.UI.WebControls.Image

    ''' <summary>
    ''' Resets and loads the session-held fields. pDoReset writes default values. pDoFlood with a
    ''' non-empty pID loads the matching Expense row over them. Both may run in one call, and the
    ''' reset always runs first. Every exception is swallowed, so a failed load leaves whatever
    ''' values were already there.
    ''' </summary>
    Private Sub fp_ProcessSessionVariables(ByVal pDoReset As Boolean,
                                           Optional ByVal pDoFlood As Boolean = False,
                                           Optional ByVal pID As String = "")

        Dim cmDB As OleDb.OleDbCommand
        Dim drDB As OleDb.OleDbDataReader = Nothing

        Try
            If pDoReset Then
                Session("txtExpID") = ""
                Session("txtExpCode") = ""
                Session("txtExpSub") = ""
                Session("txtExpDesc") = ""
                Session("txtincomeaccountid") = ""
                Session("txtexpenseaccountid") = ""
                ' The reset stores an integer 0 here, while loading a row stores the column value
                ' as a string.
                Session("ddexpensetype") = 0
                Session("txtExpCost") = "0"
                Session("txtExpMark") = "0"
                ' New records start with the tax rates held in the EXP_RateTax session keys, not
                ' with zero.
                Session("txtExpTax1") = Session("EXP_RateTax1")
                Session("txtExpTax2") = Session("EXP_RateTax2")
                Session("txtExpTax3") = Session("EXP_RateTax3")
                ' Purchase tax, the Other fields and the default group are written straight to
                ' their controls instead of to Session.
                Me.txtExpPurchaseTax.Text = "0"
                Me.TxtOther1.Text = ""
                Me.TxtOther2.Text = ""
                Me.TxtOther3.Text = ""
                Session("chkExpBillable") = False
                Session("chkExpRem") = False
                Session("chkExpProd") = False
                Session("chkExpInActive") = False
                Session("txtExpMemo") = ""
                Session("ExpMode") = ""
                ' "ALL" is the same default group that fp_SaveRecord falls back to when the box is
                ' blank.
                Me.txtExpenseDefaultGroup.Text = "ALL"
            End If

            If pDoFlood Then
                ' An empty pID skips the query, so a flood with no ID changes nothing.
                If pID <> "" Then

                    Dim vSQLStr As String = String.Empty
                    Dim vMemo As String = String.Empty
                    cmDB = Nothing
                    ' OleDb binds "?" placeholders by position, so the single parameter added
                    ' below supplies ExpID. The ID is passed as a value rather than joined into
                    ' the SQL text.
                    vSQLStr = "SELECT * FROM Expense WHERE ExpID = ?;"

                    cmDB = New OleDb.OleDbCommand(vSQLStr, Session("cnGlobal"))
                    cmDB.Parameters.AddWithValue("?", pID)

                    Try
                        'open data reader
                        drDB = cmDB.ExecuteReader()

                        ' Each row read overwrites the same keys, and ExpMode becomes "Edit" only
                        ' when a row is found. If no row matches, the mode stays as it was.
                        While drDB.Read()
                            Session("ExpMode") = "Edit"
                            ' Appending "" turns a DBNull column into an empty string, so a NULL
                            ' ExpSub is stored as "".
                            Session("ExpSelectedID") = drDB("ExpID") & ""
                            Session("txtExpID") = drDB("ExpID") & ""
                            Session("txtExpCode") = drDB("ExpCode") & ""
                            Session("txtExpSub") = drDB("ExpSub") & ""
                            Session("txtExpDesc") = drDB("ExpDescription") & ""
                            Session("txtincomeaccountid") = drDB("IncomeAccountID") & ""
                            Session("txtexpenseaccountid") = drDB("ExpenseAccountID") & ""
                            Session("ddexpensetype") = drDB("ExpType") & ""
                            Session("txtExpCost") = drDB("ExpCost") & ""
                            Session("txtExpMark") = drDB("ExpMarkup") & ""
                            Session("txtExpTax1") = drDB("Tax1_Rate") & ""
                            Session("txtExpTax2") = drDB("Tax2_Rate") & ""
                            Session("txtExpTax3") = drDB("Tax3_Rate") & ""
                            Me.TxtOther1.Text = drDB("Other1") & ""
                            Me.TxtOther2.Text = drDB("Other2") & ""
                            Me.TxtOther3.Text = drDB("Other3") & ""

                            'Rich text area
                            vMemo = drDB("Exp_Memo") & ""
                            ' The memo is converted with mdlGProc.CRTF2Text only when it is
                            ' non-empty. An empty memo leaves Session("txtExpMemo") as it was, so
                            ' reset first if a clean value is needed.
                            If vMemo.Length > 0 Then
                                Session("txtExpMemo") = mdlGProc.CRTF2Text(vMemo)
                            End If

                            ' For these three flags, CBool(...) & "" stores the string "True" or
                            ' "False", while IsInActive below is stored as a Boolean. A NULL
                            ' column leaves the earlier value in place.
                            If Not IsDBNull(drDB("ExpBillable")) Then
                                Session("chkExpBillable") = CBool(drDB("ExpBillable")) & ""
                            End If

                            If Not IsDBNull(drDB("Reimbursable")) Then
                                Session("chkExpRem") = CBool(drDB("Reimbursable")) & ""
                            End If

                            If Not IsDBNull(drDB("IsProduct")) Then
                                Session("chkExpProd") = CBool(drDB("IsProduct")) & ""
                            End If

                            If Not IsDBNull(drDB("IsInActive")) Then
                                Session("chkExpInActive") = CBool(drDB("IsInActive"))
                            End If

                            If Not IsDBNull(drDB("PurchaseTaxRate")) Then
                                ' The database value is assigned to Text through implicit
                                ' conversion. A NULL leaves the "0" written by a reset.
                                Me.txtExpPurchaseTax.Text = drDB("PurchaseTaxRate")
                            End If

                            If Not IsDBNull(drDB("DefaultGroupID")) Then
                                Me.txtExpenseDefaultGroup.Text = drDB("DefaultGroupID") & ""
                            End If
                        End While
                    Catch ex As Exception
                        'do nothing
                    Finally
                        'clean up
                        cmDB.Dispose()
                        ' The command and reader are released here, whether or not the read
                        ' succeeded.
                        cmDB = Nothing
                        vSQLStr = Nothing
                        drDB.Close()
                        drDB = Nothing
                        vMemo = Nothing
                    End Try
                End If

            End If
        Catch
            'do nothing
        End Try
    End Sub
    ''' <summary>
    ''' Close actions from both the image button and the link go through fp_NavigateToHome.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_NavigateToHome()
    End Sub

    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_NavigateToHome()
    End Sub
    ''' <summary>
    ''' Display settings are saved first, while page state is still intact. Then the data table
    ''' reference is dropped, the session keys are cleared, and a script calls
    ''' LogoutNavigator(false) in the browser. On Error Resume Next lets later steps run even if an
    ''' earlier one fails.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        fp_SaveDisplaySettings()

        'KILL DATA SETS.
        On Error Resume Next
        dt = Nothing

        'kill session variables
        fp_KillSessionVariables()

        'close the window
        Me.MaintainScrollPositionOnPostBack = False
        ' The key "Close Window" together with the page type means the block is registered at most
        ' once per response.
        Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Close Window", "<script language=Javascript> LogoutNavigator(false); </script>")
    End Sub

    ''' <summary>
    ''' Removes the keys that the reset and load write to Session. ExpSelectedID is not among them,
    ''' so it stays in the session.
    ''' </summary>
    Private Sub fp_KillSessionVariables()
        Session.Remove("txtExpID")
        Session.Remove("txtExpCode")
        Session.Remove("txtExpSub")
        Session.Remove("txtExpDesc")
        Session.Remove("txtincomeaccountid")
        Session.Remove("txtexpenseaccountid")
        Session.Remove("ddexpensetype")
        Session.Remove("txtExpCost")
        Session.Remove("txtExpMark")
        Session.Remove("txtExpTax1")
        Session.Remove("txtExpTax2")
        Session.Remove("txtExpTax3")
        Session.Remove("chkExpBillable")
        Session.Remove("chkExpRem")
        Session.Remove("chkExpProd")
        Session.Remove("chkExpInActive")
        Session.Remove("txtExpMemo")
        Session.Remove("ExpMode")
    End Sub

    ''' <summary>
    ''' Ec_mode is set to "New" just before the mode check below, so this handler always takes the
    ''' Else branch. That hides the attach, next and previous controls.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        'save display settings
        fp_SaveDisplaySettings()

        ViewState.Item("Ec_mode") = "New"

        fp_ClickNew()

        ' The entry panel and its toolbar are shown through CSS, and the list toolbar and grid are
        ' hidden further down.
        pnlDataEntry.Style.Add("display", "block")
        pnlDataEntry.Style.Add("top", "55px")

        pnlTBNew.Style.Add("display", "block")
        pnlTBNew.Style.Add("top", "0px")

        If ViewState.Item("Ec_mode") = "Edit" Then
            Me.cmdLinkFile.Visible = True
            Me.lnkAttachFiles.Visible = True
            Me.cmdNext.Visible = True
            Me.lnkNext.Visible = True
            Me.cmdPrevious.Visible = True
            Me.lnkPrevious.Visible = True

        Else
            Me.cmdLinkFile.Visible = False
            Me.lnkAttachFiles.Visible = False
            Me.cmdNext.Visible = False
            Me.lnkNext.Visible = False
            Me.cmdPrevious.Visible = False
            Me.lnkPrevious.Visible = False

        End If

        pnlTB.Style.Add("display", "none")
        gridExp.Style.Add("display", "none")

        ' Update is hidden and Save is shown. Whether Save is enabled was already set by
        ' fp_ClickNew from AllowAddNew_Exp.
        Me.cmdUpdate.Visible = False
        Me.lnkUpdate.Visible = False

        Me.cmdSave.Visible = True
        Me.lnkSave.Visible = True
    End Sub

    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        ' Passing Nothing is fine because cmdNew_Click never reads its arguments.
        cmdNew_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Puts the form into new-record state: it unlocks the code fields, sets button permissions
    ''' from session flags, fills the account lists, resets the session values and sets the mode to
    ''' "New". Any exception is swallowed, so a failure partway leaves the steps up to that point
    ''' applied.
    ''' </summary>
    Private Sub fp_ClickNew()
        Try
            Me.imgCover.Visible = False
            Me.txtExpSub.Enabled = True
            Me.txtExpCode.Enabled = True
            Me.txtExpCode.Focus()
            ' Session values are converted to Boolean when assigned. A missing key gives Nothing,
            ' which converts to False and disables the control.
            cmdGroup.Enabled = Session("AllowGroupToUse_Exp")
            lnkGroup.Enabled = Session("AllowGroupToUse_Exp")
            cmdSave.Enabled = Session("AllowAddNew_Exp")
            lnkSave.Enabled = Session("AllowAddNew_Exp")
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            cmdCancel.Enabled = True
            lnkCancel.Enabled = True
            cmdAddNew.Enabled = False
            lnkAddNew.Enabled = False
            'fill account dropdownlists
            fp_FillAccountCombos()
            'initialize session variables
            fp_ProcessSessionVariables(True)
            'set mode
            Session("ExpMode") = "New"
            'swap session variables
            fp_SwapSessionVariables(False)

            ' An index of -1 clears the grid selection, so no row is highlighted while a new
            ' record is entered.
            gridExp.SelectedIndex = -1
        Catch ex As Exception
            'do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns the page to browse state: Save and Update are off, New follows its permission flag,
    ''' and the cover image is shown. It then refills the grid and refreshes the selected record
    ''' through SetGridEditMode.
    ''' </summary>
    Public Sub fp_CancelCP()
        Try
            cmdGroup.Enabled = Session("AllowGroupToUse_Exp")
            lnkGroup.Enabled = Session("AllowGroupToUse_Exp")
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            cmdNew.Enabled = Session("AllowAddNew_Exp")
            lnkNew.Enabled = Session("AllowAddNew_Exp")
            imgCover.Visible = True

            ' When the current grid page shows exactly one row, the grid goes back to page 0
            ' before it is refilled.
            If gridExp.Items.Count = 1 Then
                gridExp.CurrentPageIndex = 0
            End If

            Call SetGridEditMode()

        Catch
            'do nothing
        End Try
    End Sub

    ''' <summary>
    ''' With the default flag of True, the grid is refilled at its current page before the record
    ''' display is refreshed. False refreshes only the record.
    ''' </summary>
    Private Sub SetGridEditMode(Optional ByVal flag As Boolean = True)
        Try
            'refill expense grid         
            If flag Then
                fp_fillExpenseGrid(gridExp.CurrentPageIndex, False)
            End If

            'refresh record
            fp_DisplaySelectedRecord()


        Catch ex As Exception
            'do nothing
        End Try
    End Sub

    ''' <summary>
    ''' The grid selection is cleared only when both the inactive checkbox and the status checkbox
    ''' are ticked. The stored filter in fs_ExpWhere is always cleared.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click
        If chkExpInActive.Checked = True Then
            If chk_Status.Checked = True Then
                gridExp.SelectedIndex = -1
            End If
        End If

        Session("fs_ExpWhere") = ""
        cmdNew.Enabled = Session("AllowAddNew_Exp")
        lnkNew.Enabled = Session("AllowAddNew_Exp")

        cmdCancel.Enabled = False
        lnkCancel.Enabled = False

        ' Hides the entry panel and its toolbar, and sets new display values on the list toolbar
        ' and grid.
        pnlDataEntry.Style.Add("display", "none")
        pnlTBNew.Style.Add("display", "none")
        pnlTB.Style.Add("display", "display")
        gridExp.Style.Add("display", "dispaly")

    End Sub

    Private Sub lnkCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        cmdCancel_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Saving from the image button and from the link both go through fp_SaveRecord.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_SaveRecord()

    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveRecord()
    End Sub

    ''' <summary>
    ''' Runs the checks from cheapest to costliest: required fields (no database), then the
    ''' duplicate-ID query, then custom field validation. Each failed check has already queued an
    ''' alert, and the method exits without writing. After the checks, fp_SwapSessionVariables(True)
    ''' runs, and the row is built from the session keys.
    ''' </summary>
    Private Sub fp_SaveRecord()
        Dim cbCB As OleDb.OleDbCommandBuilder
        Dim adDB As OleDb.OleDbDataAdapter
        Dim tblData As DataTable
        Dim vSQLStr As String = String.Empty

        If Not ff_GeneralRequiredFieldsExists() Then
            Exit Sub
        End If
        ' The ID combines code and sub with a colon: code "TRAVEL" and sub "AIR" give
        ' "TRAVEL:AIR", and an empty sub gives "TRAVEL:".
        Me.txtExpID.Text = Me.txtExpCode.Text + ":" + Me.txtExpSub.Text

        If ff_IsDuplicateClientID(Me.txtExpID.Text) Then
            Exit Sub
        End If

        If Not objCustomUIExpense.ValidateOtherFieldsForTypes(Page) Then
            Exit Sub
        End If

        fp_SwapSessionVariables(True)

        ' "1 = 2" returns no rows but still brings back the table's columns. Fill therefore gives
        ' NewRow the right schema, and the command builder can derive an INSERT from it.
        vSQLStr = "SELECT * FROM Expense WHERE 1 = 2 ;"
        'create data adapter
        adDB = New OleDb.OleDbDataAdapter(vSQLStr, CType(Session("cnGlobal"), OleDb.OleDbConnection))
        'create data set
        tblData = New DataTable
        'creat command builder
        cbCB = New OleDb.OleDbCommandBuilder(adDB)

        Try
            'fill data set
            adDB.Fill(tblData)

            'create new row
            Dim drDN As DataRow = tblData.NewRow()

            'load data into row
            drDN("ExpID") = Session("txtExpID")
            drDN("ExpCode") = Session("txtExpCode")
            drDN("ExpSub") = Session("txtExpSub")
            drDN("ExpDescription") = Session("txtExpDesc")
            drDN("IncomeAccountID") = Session("txtincomeaccountid")
            drDN("ExpenseAccountID") = Session("txtexpenseaccountid")
            drDN("ExpType") = Session("ddexpensetype")
            drDN("ExpCost") = Session("txtExpCost")
            drDN("ExpMarkup") = Session("txtExpMark")
            ' An empty tax rate becomes 0 before it is converted with
            ' gf_ConvertUSNumToGlobalDecimal.
            drDN("Tax1_Rate") = gf_ConvertUSNumToGlobalDecimal(IIf(Session("txtExpTax1") = "", 0, Session("txtExpTax1")))
            drDN("Tax2_Rate") = gf_ConvertUSNumToGlobalDecimal(IIf(Session("txtExpTax2") = "", 0, Session("txtExpTax2")))
            drDN("Tax3_Rate") = gf_ConvertUSNumToGlobalDecimal(IIf(Session("txtExpTax3") = "", 0, Session("txtExpTax3")))
            drDN("ExpBillable") = Session("chkExpBillable")
            drDN("Reimbursable") = Session("chkExpRem")
            drDN("IsProduct") = Session("chkExpProd")
            drDN("IsInActive") = Session("chkExpInActive")
            drDN("Exp_Memo") = Session("txtExpMemo")

            ' The Other values come from the text boxes, not from Session, and each passes through
            ' gf_CleanString.
            drDN("Other1") = gf_CleanString(Me.TxtOther1.Text)
            drDN("Other2") = gf_CleanString(Me.TxtOther2.Text)
            drDN("Other3") = gf_CleanString(Me.TxtOther3.Text)

            ' The server's local time is converted to UTC before it is stored.
            drDN("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

            ' A blank purchase tax is stored as NULL, while a blank Tax1 to Tax3 rate is stored as
            ' 0.
            If txtExpPurchaseTax.Text <> "" Then
                drDN("PurchaseTaxRate") = gf_ConvertUSNumToGlobalDecimal(txtExpPurchaseTax.Text)
            Else
                drDN("PurchaseTaxRate") = DBNull.Value
            End If

            ' A blank group is replaced with "ALL" both in the text box and in the stored value.
            If Me.txtExpenseDefaultGroup.Text.Trim <> "" Then
                drDN("DefaultGroupID") = gf_ValidateConstraints(Me.txtExpenseDefaultGroup.Text.Trim, "String")
            Else
                Me.txtExpenseDefaultGroup.Text = "ALL"
                drDN("DefaultGroupID") = gf_ValidateConstraints(Me.txtExpenseDefaultGroup.Text.Trim, "String")
            End If

            ' The new row is added in the Added state, so adDB.Update sends one INSERT through the
            ' command builder.
            tblData.Rows.Add(drDN)
            'commit change to db
            adDB.Update(tblData)

            'write to log file
            Try
                ' Logging has its own Try, so a failure to log does not undo the save or trigger
                ' the error alert.
                WriteToEventLogFile(Session("gs_UserID").ToString, "Expense", "New", Me.txtExpID.Text)
            Catch ex As Exception
                'do nothing
            End Try

            'clear session variable so it will not be callable
            Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data saved successfully','MID'); </script>")
            ' ExpMode is cleared here and set to "New" again by fp_ClickNew at the end.
            Session("ExpMode") = Nothing

            ' The insert has already been committed at this point. An exception from here on
            ' reaches the outer Catch and shows the save-error alert even though the row exists.
            gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDb.OleDbConnection), Session("txtExpID").ToString, "Expense", Session("gs_DataProvider"), "")

            ' The employee control table is updated only when the skip flag is off, security is
            ' on, and the user ID in upper case is not SUPERVISOR.
            If Session("giEC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                fp_UpdateEmployeeControlTable(Session("txtExpID"), "Expense", "", False)
            End If

            fp_HideShowControls()
            cmdNew.Enabled = Session("AllowAddNew_Exp")
            lnkNew.Enabled = Session("AllowAddNew_Exp")

            'Call fill grid function
            fp_fillExpenseGrid(0, False)

            'relaod tab
            fp_SwapSessionVariables(False)
            fp_ClickNew()

        Catch eSQL As Exception
            ' Any failure while filling, inserting or doing the later steps gives this same
            ' generic alert, and the exception details are dropped.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Alert Message", "<script language=Javascript> alert(' Error! Ocurred while saving data.' ); </script>")
        Finally
            'clean up
            adDB.Dispose()
            adDB = Nothing
            tblData.Dispose()
            tblData = Nothing
            cbCB.Dispose()
            cbCB = Nothing
            vSQLStr = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' A result of True means "stop saving": either a matching ExpID exists, or the count query
    ''' failed. The alert text includes the EC_CustomLabel session value.
    ''' </summary>
    Private Function ff_IsDuplicateClientID(ByVal NewExptID As String) As Boolean
        Dim cmDB As OleDb.OleDbCommand = New OleDb.OleDbCommand("SELECT Count(*) FROM Expense WHERE ExpID=?", Session("cnGlobal"))
        cmDB.Parameters.AddWithValue("?", Trim(NewExptID))
        Try
            ' ExecuteScalar returns the count as an Object, which is compared with 0 through late
            ' binding. A count of 1 or more counts as a duplicate.
            If cmDB.ExecuteScalar > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate ' + '" & Session("EC_CustomLabel") & "' + 'ID. ' + '" & Session("EC_CustomLabel") & "' + 'ID must be a unique value.'); </script>")
                Return True
            Else
                Return False
            End If
        Catch EX As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Alert Message", "<script language=Javascript> alert(' Error! Ocurred while saving data.' ); </script>")
            Return True
        Finally
            cmDB.Dispose()
            cmDB = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Expense code and description must be non-blank after trimming; the sub field is optional. A
    ''' code of spaces only fails this check.
    ''' </summary>
    Private Function ff_GeneralRequiredFieldsExists() As Boolean
        If Trim(txtExpCode.Text.Trim) = "" Or txtExpDesc.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Alert Message", "<script language=Javascript> alert('Expense Code and Description are required fields.'); </script>")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Updates from the image button and from the link both go through fp_RateUpdate.
    ''' </summary>
    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        fp_RateUpdate()
    End Sub

    Private Sub lnkUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        fp_RateUpdate()
    End Sub

End Class
