'************************************************************************************************
'PURPOSE					:	This screen is going to enable the user to access the Chart Of account Attributes. 
'                       : Edit Account information. 
'*************************************************************************************************
Imports System.Web
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Partial Class ChartOfAccounts_ChartOfAccounts
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Page-level DataSet holding the "AccountTypes" and "SubAccount" tables that feed the two
    ''' combos. Each fill clears its table first, so a refill in the same request replaces the rows
    ''' instead of adding to them.
    ''' </summary>
    Private dsAccList As New DataSet
    ''' <summary>
    ''' Holds the UTC timestamp literal built in fp_update. It is wrapped in single quotes for the
    ''' "SQL" provider and in # marks otherwise, then spliced straight into the UPDATE text.
    ''' </summary>
    Private strLastUpdated As String = ""

    '*************************************************************************************************
    '*************************************************************************************************
    ' PROCEDURE:               Page_Load
    ' DESCRIPTION:             Precedes to control the behaviour of the page load event.
    ' PARAMETERS:              sender, e 
    ' RETURNS:                 N/A
    ' EXCEPTION HANDLERS:      N/A
    ' REQUIRED FUNCTIONS:      FP_ControlAttributes: to control page load event
    '*************************************************************************************************
    '*************************************************************************************************
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The session check, the security setup, the form reset, the tree load and the date
        ' dropdowns run only on the first request. On postbacks, the tree, combos and control
        ' attributes come back from view state.
        If IsPostBack = False Then

            ' A mismatch between the stored ID and the current SessionID writes the timeout
            ' message, and Response.End stops the page, so nothing below runs.
            If Session("ID") <> Session.SessionID Then
                gp_DisplaySessionTimeOutMessage()
                Response.Write(gs_SessionExpireMessage)
                Response.End()
            End If
            'Check Security 
            If Session("MainSecurity_CHARTOFACCOUNTS") = False Then
                ' Access to the whole screen is refused here, before any per-action flags are
                ' computed.
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If
            ' Fills the giCOA_Allow* session flags. This must run before fp_ImplementSecurities,
            ' which only reads them.
            fp_getUserSecurityChartOfAccounts(Session("gs_UserID"))
            fp_ImplementSecurities()
            ' Puts the form into NEW mode and fills the account type and "sub account of" combos
            ' before the tree is loaded.
            fp_NewAccount()
            Call PopulateRootLevel()
            gp_FillDateDropdowns(cmbMonth, cmbDay, cmbYear, False)
            Call gp_SetDDmonthDDdayLocation(Me.cmbMonth, Me.cmbDay)
            ' Client handlers are attached only on the first load. WebControl attributes are kept
            ' in view state, so they stay in place on later postbacks.
            Call FP_ControlAttributesCOA()
        End If

        ' Runs on every request so the hidden decimal-places field always reflects the session
        ' setting for client script.
        txtDecPlaces.Value = CStr(Session("No_Decimals"))
        gp_AddGlobalClientVar(Page)
        ' Clears any confirm prompt on Update at the start of each request.
        ' DDAcctype_SelectedIndexChanged runs after Page_Load and can add it again, so the prompt
        ' only appears in the response that follows an account type change on an account with
        ' children.
        cmdUpdate.Attributes.Remove("onclick")
        lnkUpdate.Attributes.Remove("onclick")
    End Sub

    '*************************************************************************************************
    '*************************************************************************************************
    ' PROCEDURE:               fp_getUserSecurityChartOfAccounts
    ' DESCRIPTION:             Allows/Disallows user to access this screen
    ' PARAMETERS:              UID - UserID
    ' RETURNS:                 True/False
    ' EXCEPTION HANDLERS:      None
    ' REQUIRED FUNCTIONS:      gf_GetSecuritySettings
    '*************************************************************************************************
    '*************************************************************************************************
    Private Function fp_getUserSecurityChartOfAccounts(ByVal UID As String) As Boolean
        ' i is the slot in lbytArrPermission being filled, while j walks the settings string. They
        ' advance together, so slot i takes the character at j = 2*i.
        Dim i As Short
        ' Six slots, indices 0 to 5. Only 0 to 4 (read, update, add, delete, print) are checked
        ' below.
        Dim lbytArrPermission(5) As Byte
        Dim j As Short
        Dim lstrSecurityValues As String

        '************************************************
        'Check the Default Access Permission            '
        'Set the Permission array with Default Access   '
        'Assign the values of Permission array to        '
        'the corresponding Session variables            '
        'so using this array we set Access permission  ',
        'for object - Read, Write, Create and Delete    '
        '************************************************

        'Set the values in the array initially to setup the default permission
        Session("giCOA_AllowRead") = True
        ' Every action starts out allowed. Flags are only switched off further down when security
        ' is on and the matching slot holds 0.
        Session("giCOA_AllowUpdate") = True
        Session("giCOA_AllowAddNew") = True
        Session("giCOA_AllowDelete") = True
        Session("giCOA_AllowPrint") = True

        'set the default permissions
        For j = 0 To 5
            ' Defaults each slot to 1, so a slot with no value in the settings string counts as
            ' granted.
            lbytArrPermission(j) = CByte("1")
        Next j

        ' The settings string is treated below as single-character values separated by one
        ' delimiter each.
        lstrSecurityValues = gf_GetSecuritySettings(45, Session("gs_UserID"), Session("cnGlobal"), True, False)

        ' Fills empty pipe-delimited slots with 1. Replace does not match overlapping pairs, so
        ' one pass is not enough for runs of empties. For example, "0|||1" becomes "0|1||1" after
        ' the first pass and "0|1|1|1" after the second.
        lstrSecurityValues = lstrSecurityValues.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' Steps by 2 to skip the delimiters. For "1|0|1|1|0", j takes 0, 2, 4, 6, 8, and slots 0
        ' to 4 get 1, 0, 1, 1, 0.
        For j = 0 To Len(Trim(lstrSecurityValues)) - 1 Step 2
            'If all permission for the screen not set, set till the length of the array as default(Granted)
            Try
                ' Re-sets the slot to 1 first. If the next assignment fails, for example because a
                ' character will not convert to Byte, the slot is left granted. Slots past index 5
                ' throw, and the exception is swallowed.
                lbytArrPermission(i) = "1"
            Catch
            End Try

            'get the permission value and assign it
            Try
                ' The one-character string is converted implicitly to Byte on assignment.
                lbytArrPermission(i) = lstrSecurityValues.Substring(j, 1)
            Catch
                'Do nothing
            End Try

            i = CShort(i + 1)
        Next j

        ' When security is off, all five flags stay True whatever the settings string holds.
        If Session("gb_SecurityOn") = True Then
            If lbytArrPermission(0) = 0 Then
                Session("giCOA_AllowRead") = False
            End If

            If lbytArrPermission(1) = 0 Then
                Session("giCOA_AllowUpdate") = False
            End If

            If lbytArrPermission(2) = 0 Then
                Session("giCOA_AllowAddNew") = False
            End If

            If lbytArrPermission(3) = 0 Then
                Session("giCOA_AllowDelete") = False
            End If

            If lbytArrPermission(4) = 0 Then
                Session("giCOA_AllowPrint") = False
            End If

        End If
    End Function

    '*************************************************************************************************
    '*************************************************************************************************
    ' PROCEDURE:               fp_ImplementSecurities
    ' DESCRIPTION:             Validates the permissions for the objects 
    ' PARAMETERS:              N/A
    ' RETURNS:                 N/A
    ' EXCEPTION HANDLERS:      N/A
    ' REQUIRED FUNCTIONS:      N/A
    '*************************************************************************************************
    '*************************************************************************************************
    Private Sub fp_ImplementSecurities()
        ' With no read right, the response ends here, so the button settings below never matter.
        If Session("giCOA_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Both the image button and the link button are switched off for each action, since every
        ' action is offered in both forms.
        If Session("giCOA_AllowUpdate") = False Then
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
        End If

        If Session("giCOA_AllowDelete") = False Then
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
        End If

        ' Without add rights, Save is disabled along with New, because Save inserts new accounts.
        ' fp_NewAccount later sets Save from the same flag.
        If Session("giCOA_AllowAddNew") = False Then
            cmdNew.Enabled = False
            LnkNew.Enabled = False
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        End If

        If Session("giCOA_AllowPrint") = False Then
            cmdPrint.Enabled = False
            lnkPrint.Enabled = False
        End If

    End Sub

    '*************************************************************************************************
    '*************************************************************************************************
    ' PROCEDURE:               FP_ControlAttributesCOA
    ' DESCRIPTION:             Proceed to assign page attributes to the controls in the page.
    ' PARAMETERS:              N/A 
    ' RETURNS:                 N/A
    ' EXCEPTION HANDLERS:      N/A
    '*************************************************************************************************
    '*************************************************************************************************

    Public Sub FP_ControlAttributesCOA()
        ' All three date combos call the same client check with the ids of all three, so a change
        ' to any part re-validates the full date.
        cmbDay.Attributes.Add("onchange", "javascript:validateDates2('cmbDay', 'cmbMonth', 'cmbYear')")
        cmbMonth.Attributes.Add("onchange", "javascript:validateDates2('cmbDay', 'cmbMonth', 'cmbYear')")
        cmbYear.Attributes.Add("onchange", "javascript:validateDates2('cmbDay', 'cmbMonth', 'cmbYear')")
        txtaccBlnc.Attributes.Add("onfocus", "javascript:Focused(this)")
        ' The balance box limits keystrokes to numeric input and runs RatesEdited on blur.
        txtaccBlnc.Attributes.Add("onblur", "javascript:RatesEdited('txtaccBlnc');")
        txtaccBlnc.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        'call to handle onexit event in generic java script.
        txtaccname.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtaccno.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        ' The description limit of 95 is applied on both keyup and blur, so text that arrives
        ' without keystrokes is also checked when focus leaves.
        txtaccDescrpsn.Attributes.Add("onkeyup", "javascript:textLimit(this, 95)")
        txtaccDescrpsn.Attributes.Add("onblur", "javascript:textLimit(this, 95)")
        ' The image button takes an onclick handler, while the link button takes its href, so both
        ' open the same help page.
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/chart_of_accounts.htm',false);")
        LnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/chart_of_accounts.htm',false);")
    End Sub

#Region "Begin Chart Of Accounts Procedures..."

    '*************************************************************************************************
    '*************************************************************************************************
    ' PROCEDURE:               fp_FillAccountTypesCombo
    ' DESCRIPTION:             Proceed to fill the Account types with the values from the AccontName Table
    ' PARAMETERS:              N/A
    ' RETURNS:                 N/A
    ' EXCEPTION HANDLERS:      None
    ' REQUIRED FUNCTIONS:      N/A
    '*************************************************************************************************
    '*************************************************************************************************
    Private Sub fp_FillAccountTypesCombo()
        ' Any failure in here is swallowed and leaves both combos as they were.
        Try
            Dim strSQL As String = String.Empty
            strSQL = "SELECT AccountTypeID,AccountTypeName FROM AccountTypeList"
            Dim cmdAccList As OleDbDataAdapter = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
            ' Clearing the table before Fill stops repeated calls from piling up duplicate rows.
            If (Not dsAccList.Tables("AccountTypes") Is Nothing) Then
                dsAccList.Tables("AccountTypes").Clear()
            End If
            cmdAccList.Fill(dsAccList, "AccountTypes")
            DDAcctype.DataSource = dsAccList.Tables("AccountTypes")
            DDAcctype.DataBind()

            DDAcctype.DataValueField = "AccountTypeID"
            DDAcctype.DataTextField = "AccountTypeName"
            'Select Statement to get Account list as a sub account
            strSQL = "SELECT AccountID,AccountID + ' |. ' + AccountName as NAME from accountlist where accounttypeid=0"
            cmdAccList.SelectCommand.CommandText = strSQL
            If (Not dsAccList.Tables("SubAccount") Is Nothing) Then
                dsAccList.Tables("SubAccount").Clear()
            End If
            cmdAccList.Fill(dsAccList, "SubAccount")
            DDSubAcctOf.DataSource = dsAccList.Tables("SubAccount")
            DDSubAcctOf.DataBind()
            DDSubAcctOf.DataValueField = "AccountID"
            DDSubAcctOf.DataTextField = "Name"
            ' A blank entry is added and selected. A blank parent is what fp_saveRecord stores as
            ' DBNull and fp_update writes as ParentAccountID=NULL, so the account becomes a root.
            DDSubAcctOf.Items.Add("")
            DDSubAcctOf.SelectedValue = ""
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Loads only the top level of the account tree. Deeper levels come in on demand through
    ''' TreeView1_TreeNodePopulate and PopulateSubLevel.
    ''' </summary>
    Private Sub PopulateRootLevel()
        Dim dt As New DataTable
        Dim strSQL As String = ""
        Try
            'Get the list of nodes from the db table
            Select Case UCase(Session("gs_DataProvider"))
                Case "JET"
                    ' Both provider branches build the same query. Each row carries the display
                    ' text "ID ( Name ) ", the inactive flag, and a correlated count of its direct
                    ' children, which PopulateNodes uses to decide whether the node can expand.
                    strSQL = "SELECT AccountID, AccountID + ' ( ' + AccountName  + ' ) '  as TText, IsInactive, " & _
                        "(SELECT count(*) FROM AccountList "
                    ' Root accounts are those whose ParentAccountID is NULL or an empty string.
                    ' Both forms occur because a blank parent is stored as DBNull on insert and as
                    ' NULL on update.
                    strSQL += " WHERE ParentAccountID=AL.AccountID) AS childnodecount FROM AccountList AL WHERE ParentAccountID IS NULL OR ParentAccountID='' "
                Case Else
                    strSQL = "SELECT AccountID, AccountID + ' ( ' + AccountName  + ' ) '  as TText, IsInactive, " & _
                        "(SELECT count(*) FROM AccountList "
                    strSQL += " WHERE ParentAccountID=AL.AccountID) AS childnodecount FROM AccountList AL WHERE ParentAccountID IS NULL OR ParentAccountID='' "
            End Select

            ' OleDbDataAdapter.Fill opens and closes the connection itself if it is closed, and
            ' leaves it open if it was already open.
            Dim da As New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
            da.Fill(dt)
            ' The tree is cleared in both branches, so an empty AccountList shows an empty tree.
            ' On an exception the tree keeps its previous nodes.
            If dt.Rows.Count > 0 Then
                TreeView1.Nodes.Clear()
                PopulateNodes(dt, TreeView1.Nodes)
                TreeView1.ExpandAll()
                TreeView1.ExpandDepth = 10
            Else
                'No Rows Were Returned.
                TreeView1.Nodes.Clear()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the AccountTypeName whose AccountTypeID equals the value passed in. If no row
    ''' matches, ExecuteScalar gives Nothing, and that is returned.
    ''' </summary>
    Private Function Fp_GetAccoutTypeName(ByVal AccountID As String)
        Dim Cmd As OleDbCommand = Nothing
        Dim strdbquery As String

        Dim accname As String = ""
        Try
            strdbquery = "SELECT AccountTypeName FROM AccountTypeList WHERE AccountTypeID = ?;"
            Cmd = New OleDbCommand(strdbquery, Session("CnGlobal"))
            ' OleDb binds parameters by position to the ? marks, and the name given here has no
            ' effect on the binding.
            Cmd.Parameters.AddWithValue("@AccountTypeID", AccountID)
            accname = Cmd.ExecuteScalar
        Catch ex As Exception
        Finally
            Cmd.Dispose()
        End Try
        Return (accname)
    End Function

    ''' <summary>
    ''' Loads the direct children of one account under its tree node. The column shape matches
    ''' PopulateRootLevel, so PopulateNodes handles both the same way.
    ''' </summary>
    Private Sub PopulateSubLevel(ByVal parentid As String, ByVal parentNode As TreeNode)
        Dim dt As New DataTable
        Dim strSQL As String = ""
        'Get the list of nodes from the db table
        Select Case UCase(Session("gs_DataProvider"))
            Case "JET"
                strSQL = "SELECT AccountID, AccountID + ' ( ' + AccountName + ' ) '   AS TText,IsInactive," & _
                    "(SELECT count(*) FROM AccountList "
                strSQL += " WHERE ParentAccountID=AL.AccountID) as childnodecount FROM AccountList AL WHERE ParentAccountID=?"
            Case Else
                strSQL = "SELECT AccountID, AccountID + ' ( ' + AccountName  + ' ) '  AS TText,IsInactive," & _
                    "(SELECT count(*) FROM AccountList "
                strSQL += " WHERE ParentAccountID=AL.AccountID) as childnodecount FROM AccountList AL WHERE ParentAccountID=?"
        End Select

        Try
            Dim da As New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
            ' parentid is the AccountID stored in the expanding node's Value.
            da.SelectCommand.Parameters.AddWithValue("@ParentAccountID", parentid)
            da.Fill(dt)
            PopulateNodes(dt, parentNode.ChildNodes)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Turns each row into a TreeNode that shows TText and stores AccountID in Value. A failure
    ''' partway leaves the nodes already added in place.
    ''' </summary>
    Private Sub PopulateNodes(ByVal dt As DataTable, ByVal nodes As TreeNodeCollection)
        'Loop thru each row in the table and create a tree node  
        'which stores the account id 
        Dim dr As DataRow
        Dim tn As TreeNode

        Try
            For Each dr In dt.Rows
                tn = New TreeNode()
                'name the tree node by the account name  
                tn.Text = dr("TText").ToString()
                'save the accid in the node’s value property  
                tn.Value = dr("AccountID").ToString()

                ' The node is added to the collection before PopulateOnDemand is set on it.
                nodes.Add(tn)
                'If node has child nodes, then enable on-demand populating  
                tn.PopulateOnDemand = (CInt(dr("childnodecount")) > 0)
            Next
        Catch ex As Exception
        End Try

    End Sub

    '*************************************************************************************************
    '*************************************************************************************************
    ' PROCEDURE             :           TreeView1_TreeNodeDataBound
    ' DESCRIPTION           :           Help users with tooltip messages for treeview nodes
    ' PARAMETERS			:			sender:
    '                                   e - Current Node
    ' OTHER PROCEDURES REQ  :    
    '*************************************************************************************************
    '*************************************************************************************************
    Protected Sub TreeView1_TreeNodeDataBound(ByVal sender As Object, ByVal e As TreeNodeEventArgs) Handles TreeView1.TreeNodeDataBound
        ' The tooltip is chosen from the node's Checked state.
        If e.Node.Checked Then
            e.Node.ToolTip.Insert(0, "InActive Account")
        Else
            e.Node.ToolTip = "Active Account"
        End If
    End Sub

    ''' <summary>
    ''' Raised when a node marked PopulateOnDemand is expanded. The node's Value (its AccountID) is
    ''' the parent key for the child query, so each expand loads exactly one more level.
    ''' </summary>
    Protected Sub TreeView1_TreeNodePopulate(ByVal sender As Object, ByVal e As TreeNodeEventArgs) Handles TreeView1.TreeNodePopulate
        Try
            PopulateSubLevel(e.Node.Value, e.Node)
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub DDAcctype_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DDAcctype.SelectedIndexChanged
        ''*************************************************************************************************
        ''*************************************************************************************************
        '' PROCEDURE     :           DDAcctype_SelectedIndexChanged
        '' DESCRIPTION   :           Fill Sub account as combo box based on Account type selection
        '' PARAMETERS    :           sender , e -  standard arguments given all control events
        '' RETURNS       :           Call a procedure
        '' REQ PROCEDURES:           fp_setSubAccoutnOfCombo()
        ''*************************************************************************************************
        ''*************************************************************************************************

        Dim strSQL As String = String.Empty
        Dim strSQLCount As String = ""
        ' The adapter is built with an empty command, and its text is set only in the NEW-mode
        ' branch below.
        Dim cmdAccList As OleDbDataAdapter = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
        ' In EDIT mode with no node selected, there is no account to re-type, so only an alert is
        ' sent.
        If Session("ACC_MODE") = "EDIT" AndAlso IsNothing(TreeView1.SelectedNode) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), "Alert Message", "<script language=Javascript> alert('To change the account type \nPlease! select your Account ID.' ); </script>")
        ElseIf Session("ACC_MODE") = "EDIT" Then

            ' In EDIT mode the parent list is rebuilt for the newly chosen type, leaving out the
            ' account itself and its descendants.
            fp_setSubAccoutnOfCombo()
            If Not IsNothing(TreeView1.SelectedNode) Then
                ' Counts only the child nodes present in the tree. When any are present, Update
                ' gets a confirm prompt, because fp_update also changes the type of the whole
                ' subtree.
                If TreeView1.SelectedNode.ChildNodes.Count > 0 Then 'checks childs
                    cmdUpdate.Attributes.Add("onclick", "javascript: return confirm('There are some sub Accounts under this Account \n Would you Like to Update the Record \n and change the Subaccounts too?');")
                    lnkUpdate.Attributes.Add("onclick", "javascript: return confirm('There are some sub Accounts under this Account \n Would you Like to Update the Record \n and change the Subaccounts too?');")
                End If
            End If
        Else

            Try
                strSQL = "SELECT AccountID,AccountID + ' |. ' + AccountName as NAME from accountlist where accounttypeid=? "
                strSQLCount = "SELECT COUNT(AccountID) from accountlist where accounttypeid=? "
                Dim cmdGetNamesCount As OleDbCommand = New OleDbCommand(strSQLCount, Session("cnGlobal"))
                cmdGetNamesCount.Parameters.AddWithValue("@AccountTypeID", DDAcctype.SelectedValue)
                ' Counts the accounts of the chosen type first. With none, the parent combo is
                ' emptied instead of bound to an empty table, so the new account can only be a
                ' root.
                If cmdGetNamesCount.ExecuteScalar > 0 Then
                    'the following statement is used for populating the ddsubacct of combo box in new mode
                    cmdAccList.SelectCommand.CommandText = strSQL
                    cmdAccList.SelectCommand.Parameters.AddWithValue("@AccountTypeID", DDAcctype.SelectedValue)
                    If (Not dsAccList.Tables("SubAccount") Is Nothing) Then
                        dsAccList.Tables("SubAccount").Clear()
                    End If
                    cmdAccList.Fill(dsAccList, "SubAccount")
                    DDSubAcctOf.DataSource = Nothing
                    DDSubAcctOf.DataSource = dsAccList.Tables("SubAccount")
                    DDSubAcctOf.DataBind()
                    DDSubAcctOf.DataValueField = "AccountID"
                    DDSubAcctOf.DataTextField = "Name"
                    ' The blank "no parent" entry is appended after binding and selected, matching
                    ' fp_FillAccountTypesCombo.
                    DDSubAcctOf.Items.Add("")
                    DDSubAcctOf.SelectedValue = ""
                Else
                    DDSubAcctOf.Items.Clear()
                    DDSubAcctOf.DataSource = Nothing
                    DDSubAcctOf.DataBind()

                End If
                txtaccname.Focus()
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns every descendant of the given account, not just its direct children, as a
    ''' comma-separated list of quoted IDs ready for an SQL IN clause. The given account itself is
    ''' not in the list. If it has no descendants, the result is an empty string.
    ''' </summary>
    Public Function ff_GetAllChildNodes(ByVal pSelectedAccID As String) As String
        'Used to get a list of all (descendent) child nodes of the currently selected node.
        'This list is then used to update the parentaccountid field in children who are not 
        'the child `nodes` of currentnode but grandchildren or far far descendents of children.

        Dim strDBSQL As String = String.Empty
        Dim ODRList As OleDbDataReader = Nothing
        Dim ls_query As New OleDbCommand
        ls_query.Connection = Session("cnGlobal")
        Dim strParentID As String = pSelectedAccID.Trim
        Dim sb As New System.Text.StringBuilder
        ' DatArr works as a breadth-first queue that starts with the root ID. row_Cursor is the
        ' 1-based position of the next account whose children are fetched, and the loop ends once
        ' it passes the last queued ID.
        Dim row_Cursor As Integer = 1
        Dim DatArr As New ArrayList
        DatArr.Add(strParentID)
        Try
            Do While DatArr.Count >= row_Cursor
                strDBSQL = "SELECT AccountID from AccountList WHERE ParentAccountID = ?;"
                ls_query.CommandText = strDBSQL
                ls_query.Parameters.Clear()
                ' Positional parameter, rebound on each pass after clearing the previous one.
                ls_query.Parameters.AddWithValue("@ParentAccountID", CStr(DatArr(row_Cursor - 1)))
                ODRList = ls_query.ExecuteReader

                Do While ODRList.Read
                    ' Each child found is queued so its own children are fetched later, and it is
                    ' written to the output with any single quote doubled. For example, if A has
                    ' children B and C, and B has child D, then DatArr ends as A, B, C, D and the
                    ' result is 'B','C','D'.
                    DatArr.Add(ODRList("AccountID"))
                    sb.Append("'" & CStr(ODRList("AccountID")).Replace("'", "''") & "',")
                Loop
                row_Cursor = row_Cursor + 1
                ' The reader is closed before the next query runs on the same command and
                ' connection, since an open reader keeps the connection busy.
                ODRList.Close()
            Loop
            If sb.Length <> 0 Then
                ' Drops the trailing comma left by the last Append.
                sb = sb.Remove(sb.Length - 1, 1)
            End If
            ' The result is only assigned after the whole walk, so an exception makes the function
            ' return Nothing rather than a partial list.
            ff_GetAllChildNodes = sb.ToString
        Catch ex As Exception
        Finally
            If (ODRList IsNot Nothing) AndAlso (ODRList.IsClosed = False) Then
                ODRList.Close()
            End If
            ls_query = Nothing
        End Try
    End Function

    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        ' All three required fields are checked together. Focus then goes to the first empty one,
        ' in the order type, name, number.
        If txtaccno.Text.Trim = "" Or txtaccname.Text.Trim = "" Or DDAcctype.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), "Alert Message", "<script language=Javascript> alert('Account Type, Account Number and Account Name are required fields. '); </script>")
            If DDAcctype.Text.Trim = "" Then
                DDAcctype.Focus()
            ElseIf txtaccname.Text.Trim = "" Then
                txtaccname.Focus()
            ElseIf txtaccno.Text.Trim = "" Then
                txtaccno.Focus()
            End If
        Else
            ' The "1 = 2" query returns no rows but gives the AccountList schema for the insert.
            ' The count query checks whether the account number already exists, with single quotes
            ' doubled in the inlined value.
            Call fp_saveRecord("SELECT * FROM AccountList WHERE 1 = 2 ;", "SELECT COUNT(AccountID) FROM AccountList WHERE AccountID = '" & txtaccno.Text.Trim.Replace("'", "''") & "';")
        End If
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        If txtaccno.Text.Trim = "" Or txtaccname.Text.Trim = "" Or DDAcctype.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), "Alert Message", "<script language=Javascript> alert('Account Type, Account Number and Account Name are required fields. '); </script>")
            ' Same check as cmdSave_Click, but focus goes to the account number before the name.
            If DDAcctype.Text.Trim = "" Then
                DDAcctype.Focus()
            ElseIf txtaccno.Text.Trim = "" Then
                txtaccno.Focus()
            ElseIf txtaccname.Text.Trim = "" Then
                txtaccname.Focus()
            End If
        Else
            Call fp_saveRecord("SELECT * FROM AccountList WHERE 1 = 2 ;", "SELECT COUNT(AccountID) FROM AccountList WHERE AccountID = '" & txtaccno.Text.Trim.Replace("'", "''") & "';")
        End If
    End Sub

    ''' <summary>
    ''' Saves the edited account. If the selected node has child nodes in the tree, the new account
    ''' type is also pushed down to every descendant before the account's own row is updated.
    ''' </summary>
    Sub fp_update()
        ''*************************************************************************************************
        ''*************************************************************************************************
        '' PROCEDURE     :           fp_Update
        '' DESCRIPTION   :           Validates and proceed to update an existing account
        '' PARAMETERS    :           N/A
        '' RETURNS       :           N/A
        '' REQ PROCEDURES:           gf_ConvertNumToUSDecimal
        ''*************************************************************************************************
        ''*************************************************************************************************

        Dim dtmDate As Object
        Dim strUpdate As String = ""
        Dim strChildNodes As String
        ' Only name and number are checked here. The account type combo is not.
        If txtaccname.Text = "" Or IsNothing(txtaccname.Text) Or txtaccno.Text = "" Or IsNothing(txtaccno.Text) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), "Alert Message", "<script language=Javascript> alert('Account Type, Account Number and Account Name are required fields. ' ); </script>")
            txtaccname.Focus()
        Else
            ' Any date combo left at its placeholder or blank makes the whole opening balance date
            ' fall back to today. Otherwise the three selected values are kept in session for the
            ' conversion below.
            If cmbMonth.SelectedItem.Text = "MM" Or cmbDay.SelectedItem.Text = "DD" Or cmbYear.SelectedItem.Text = "YYYY" Or cmbMonth.SelectedItem.Text = "" Or cmbDay.SelectedItem.Text = "" Or cmbYear.SelectedItem.Text = "" Then
                Session("AccountBlncDay") = Today.Day
                Session("AccountBlncMonth") = Today.Month
                Session("AccountBlncYear") = Today.Year
            Else
                Session("AccountBlncDay") = cmbDay.SelectedValue
                Session("AccountBlncMonth") = cmbMonth.SelectedValue
                Session("AccountBlncYear") = cmbYear.SelectedValue
            End If

            ' Repeats the placeholder test on the session values before converting them.
            If Session("AccountBlncMonth").ToString = "MM" Or Session("AccountBlncDay").ToString = "DD" Or Session("AccountBlncYear").ToString = "YYYY" Then
                dtmDate = gf_ConvertDateToString(Date.Today.Day, Date.Today.Month, Date.Today.Year)
            Else
                dtmDate = gf_ConvertDateToString(Session("AccountBlncDay"), Session("AccountBlncMonth"), Session("AccountBlncYear"))
            End If
            Try
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        ' The UTC time is formatted by MakeUSDATE and wrapped as a quoted literal
                        ' for "SQL", or in # marks for other providers. That wrapped text is
                        ' spliced into each UPDATE below.
                        strLastUpdated = "'" & MakeUSDATE(System.DateTime.UtcNow, True) & "'"
                    Case Else
                        strLastUpdated = " #" & MakeUSDATE(System.DateTime.UtcNow, True) & "# "
                End Select
                ' Updates the direct children first, by ParentAccountID equal to this account. The
                ' second statement then updates every row whose parent is any descendant, which
                ' covers grandchildren and deeper. For A→B→D, the first sets B; the list is
                ' 'B','D', and the second sets D.
                If TreeView1.SelectedNode.ChildNodes.Count > 0 Then
                    strUpdate = "UPDATE AccountList SET AccountTypeID = ?,LastUpdated=" & strLastUpdated & ""
                    strUpdate = strUpdate & " WHERE ParentAccountID=?;"
                    Dim cmdChildren As New OleDbCommand(strUpdate, CType(Session("cnGlobal"), Data.OleDb.OleDbConnection))
                    cmdChildren.Parameters.AddWithValue("@AccountTypeID", DDAcctype.SelectedValue)
                    cmdChildren.Parameters.AddWithValue("@ParentAccountID", txtaccno.Text)
                    cmdChildren.ExecuteNonQuery()
                    strChildNodes = ff_GetAllChildNodes(txtaccno.Text)
                    If Not (strChildNodes = "") Or Not IsNothing(strChildNodes) Then
                        strUpdate = "UPDATE AccountList SET AccountTypeID = ?,LastUpdated=" & strLastUpdated & ""
                        ' The IN list comes from ff_GetAllChildNodes with its values already
                        ' quoted and escaped.
                        strUpdate = strUpdate & " WHERE ParentAccountID IN (" & strChildNodes & ");"
                        Dim cmdDescendants As New OleDbCommand(strUpdate, CType(Session("cnGlobal"), Data.OleDb.OleDbConnection))
                        cmdDescendants.Parameters.AddWithValue("@AccountTypeID", DDAcctype.SelectedValue)
                        cmdDescendants.ExecuteNonQuery()
                    End If
                End If

            Catch ex As Exception
            End Try

            'Proceed the sql update statement to update the table with the new values
            strUpdate = "UPDATE accountlist set "
            strUpdate = strUpdate & "AccountTypeID=?,"
            ' Name and description go through gf_CleanString and are inlined. The balance has the
            ' currency symbol stripped and is converted with gf_ConvertNumToUSDecimal before being
            ' inlined.
            strUpdate = strUpdate & "accountname='" & gf_CleanString(txtaccname.Text) & "'," & _
                "OpenBalance=" & gf_ConvertNumToUSDecimal(txtaccBlnc.Text.Replace(gs_decCurrSym, "")) & ", " & _
                "AccountDesc='" & gf_CleanString(txtaccDescrpsn.Text.Trim) & "',"
            ' A blank parent writes a literal NULL and adds no placeholder, so the account becomes
            ' a root.
            If DDSubAcctOf.SelectedValue = "" Then
                strUpdate = strUpdate & "ParentAccountID=NULL,"
            Else
                strUpdate = strUpdate & "ParentAccountID=?,"
            End If
            Select Case UCase(Session("gs_DataProvider"))
                Case "JET"
                    ' JET takes # date literals, and other providers take quoted strings.
                    strUpdate = strUpdate & "OpenBalanceDate = #" & MakeUSDATE(CDate(dtmDate), False) & "#, "
                Case Else
                    strUpdate = strUpdate & "OpenBalanceDate = '" & MakeUSDATE(CDate(dtmDate), False) & "',"
            End Select

            If chkinactive.Checked = True Then
                ' The inactive flag is stored as -1 for checked and 0 for unchecked.
                strUpdate = strUpdate & " IsInactive=-1"
            Else
                strUpdate = strUpdate & " IsInactive=0"

            End If

            strUpdate = strUpdate & ",LastUpdated = " & strLastUpdated & ""
            strUpdate = strUpdate & " WHERE AccountID=?;"
            Try
                Dim dbCommand As New OleDbCommand(strUpdate, Session("cnGlobal"))
                ' The parameters must be added in the same order as the ? marks: type, then parent
                ' (only when its placeholder was emitted), then AccountID. Adding the parent value
                ' without its placeholder would shift the AccountID binding.
                dbCommand.Parameters.AddWithValue("@AccountTypeID", DDAcctype.SelectedValue)
                If DDSubAcctOf.SelectedValue <> "" Then
                    dbCommand.Parameters.AddWithValue("@ParentAccountID", DDSubAcctOf.SelectedValue)
                End If
                dbCommand.Parameters.AddWithValue("@AccountID", txtaccno.Text)
                dbCommand.ExecuteNonQuery()
            Catch ex As Exception
                ' Errors go to gp_ExceptionHandler. The audit entry and the tree reload below
                ' still run afterwards.
                gp_ExceptionHandler(ex)
            Finally
            End Try
            'Write to Audit Trial
            Call WriteToEventLogFile(CStr(Session("gs_UserID").ToString), "Chart of Accounts", "Modify", gf_CleanString(txtaccno.Text.Trim))
            'End of Audit Trial
            If Not TreeView1.SelectedValue = "" Then
                TreeView1.SelectedNode.Selected = True
            End If
            ' Rebuilds the tree from the root so that changed names, parents and inactive flags
            ' are shown.
            PopulateRootLevel()
        End If
    End Sub

    Private Sub fp_saveRecord(ByVal sSQL1 As String, ByVal SQLCount As String)
        ''*************************************************************************************************
        ''*************************************************************************************************
        '' PROCEDURE     :           fp_saveRecord
        '' DESCRIPTION   :           Validates and insert a new account record in db table
        '' PARAMETERS    :           sSQL1,SQLCount - sql string values
        '' RETURNS       :           Exception if any 
        '' REQ PROCEDURES:           gf_CleanString
        ''*************************************************************************************************
        ''*************************************************************************************************

        Dim objDataAdapter As OleDbDataAdapter
        Dim objDataTable As DataTable
        Dim objDataRow As DataRow
        Dim objDataCommand As OleDbCommandBuilder
        Dim strInsert As String = String.Empty
        Dim dtmDate As Object
        Try
            ' The result of the duplicate check must be numeric. A count of 1 means the account
            ' number is already taken, and nothing is inserted.
            If CDbl(gf_ExecuteQueryScalar(SQLCount, Session("cnGlobal"))) = 1 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), "Alert Message", "<script language=Javascript> alert('Account No. already exists.' ); </script>")
                txtaccno.Focus()
                Exit Sub
            Else
                objDataAdapter = New OleDbDataAdapter(sSQL1, CType(Session("CnGlobal"), OleDbConnection))
                objDataTable = New DataTable
                ' The command builder derives the INSERT statement from the schema-only SELECT.
                ' objDataAdapter.Update uses it for the new row.
                objDataCommand = New OleDbCommandBuilder(objDataAdapter)
                objDataAdapter.Fill(objDataTable)
                objDataRow = objDataTable.NewRow
                strInsert = String.Empty

                objDataRow.Item("AccountID") = gf_CleanString(txtaccno.Text.Trim)
                ' The ordinals follow AccountList's column order: 1 is the account type, 4 the
                ' description, 5 the opening balance and 6 the opening balance date. fp_EditMode
                ' reads the same ordinals.
                objDataRow.Item(1) = DDAcctype.SelectedValue.ToUpper
                objDataRow.Item("AccountName") = gf_CleanString(txtaccname.Text.Trim)
                ' A blank "sub account of" selection is stored as DBNull, which makes the account
                ' a root that PopulateRootLevel picks up.
                objDataRow.Item("ParentAccountID") = IIf(DDSubAcctOf.SelectedValue = "", DBNull.Value, DDSubAcctOf.SelectedValue)
                objDataRow.Item(4) = gf_CleanString(txtaccDescrpsn.Text.Trim)
                ' The balance text, with the currency symbol removed, is converted to the column's
                ' type when assigned. Text that cannot convert raises an exception, and its
                ' message is shown in the alert below.
                objDataRow.Item(5) = txtaccBlnc.Text.Replace(gs_decCurrSym, "")

                ' Same date fallback as fp_update: any placeholder or blank part means today's
                ' date.
                If cmbMonth.SelectedItem.Text = "MM" Or cmbDay.SelectedItem.Text = "DD" Or cmbYear.SelectedItem.Text = "YYYY" Or cmbMonth.SelectedItem.Text = "" Or cmbDay.SelectedItem.Text = "" Or cmbYear.SelectedItem.Text = "" Then
                    Session("AccountBlncDay") = Today.Day
                    Session("AccountBlncMonth") = Today.Month
                    Session("AccountBlncYear") = Today.Year
                Else
                    Session("AccountBlncDay") = cmbDay.SelectedValue
                    Session("AccountBlncMonth") = cmbMonth.SelectedValue
                    Session("AccountBlncYear") = cmbYear.SelectedValue
                End If

                If Session("AccountBlncMonth").ToString = "MM" Or Session("AccountBlncDay").ToString = "DD" Or Session("AccountBlncYear").ToString = "YYYY" Then
                    dtmDate = gf_ConvertDateToString(Date.Today.Day, Date.Today.Month, Date.Today.Year)
                Else
                    dtmDate = gf_ConvertDateToString(Session("AccountBlncDay"), Session("AccountBlncMonth"), Session("AccountBlncYear"))
                End If
                objDataRow.Item(6) = dtmDate

                If chkinactive.Checked = True Then
                    objDataRow.Item("IsInActive") = -1
                Else
                    objDataRow.Item("IsInActive") = 0
                End If
                ' LastUpdated is stored in UTC, matching the UTC literal used by fp_update.
                objDataRow.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                objDataTable.Rows.Add(objDataRow)
                ' Writes only the single added row, through the builder's INSERT.
                objDataAdapter.Update(objDataTable)
                'Write to Audit Trial
                Call WriteToEventLogFile(CStr(Session("gs_UserID").ToString), "Chart of Accounts", "New", gf_CleanString(txtaccno.Text.Trim))
                'End of Audit Trial
                PopulateRootLevel()

                ' After a successful insert, the form is reset for another new account.
                fp_NewAccount()
            End If
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), "Alert Message", "<script language=Javascript> alert('" & ex.Message.ToString() & "'); </script>")
        End Try
    End Sub

    ''' <summary>
    ''' Selecting a node loads that account into the form in EDIT mode.
    ''' </summary>
    Protected Sub TreeView1_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView1.SelectedNodeChanged
        ''*************************************************************************************************
        ''*************************************************************************************************
        '' PROCEDURE        :           TreeView1_SelectedNodeChanged
        '' DESCRIPTION      :           Display the account details on selection of Treenode
        '' PARAMETERS       :           sender ,e
        '' RETURNS          :           N/A
        ''*************************************************************************************************
        ''*************************************************************************************************

        Call fp_EditMode()

    End Sub

    ''' <summary>
    ''' Excluding the account itself and all its descendants keeps an account from being made a sub
    ''' account of itself or of one of its own descendants.
    ''' </summary>
    Sub fp_setSubAccoutnOfCombo()
        'Fills the Sub Account Of combo for the selected account, leaving out the account itself and its descendants
        Dim strSQL As String = String.Empty
        Dim strSQLCount As String = ""
        Dim strChildNodes As String
        Dim cmdAccList As OleDbDataAdapter = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
        Try
            ' A Nothing result here throws on Trim and lands in the swallowed Catch, leaving the
            ' combo unchanged.
            strChildNodes = ff_GetAllChildNodes(TreeView1.SelectedNode.Value)
            If strChildNodes.Trim.Length > 0 Then
                strSQL = "SELECT AccountID,AccountID + ' |. ' + AccountName as NAME from accountlist where accounttypeid=? "
                strSQL = strSQL & " and AccountID <> ? AND AccountID NOT IN(" & strChildNodes & ")"
                strSQLCount = "SELECT COUNT(AccountID) from accountlist where accounttypeid=? "
                strSQLCount = strSQLCount & "and AccountID <> ? AND AccountID NOT IN(" & strChildNodes & ")"
            Else

                strSQL = "SELECT AccountID,AccountID + ' |. ' + AccountName as NAME from accountlist where accounttypeid=? "
                strSQL = strSQL & "and AccountID <> ? "
                strSQLCount = "SELECT COUNT(AccountID) from accountlist where accounttypeid=? "
                strSQLCount = strSQLCount & " and AccountID <> ? "
            End If

            ' The count runs first with the same filter. Positional parameters follow the order
            ' type, then AccountID.
            Dim cmdGetNamesCount As OleDbCommand = New OleDbCommand(strSQLCount, Session("cnGlobal"))
            cmdGetNamesCount.Parameters.AddWithValue("@AccountTypeID", DDAcctype.SelectedValue)
            cmdGetNamesCount.Parameters.AddWithValue("@AccountID", TreeView1.SelectedNode.Value)
            ' With no candidates, the combo is emptied, so the account can only stay a root.
            If cmdGetNamesCount.ExecuteScalar > 0 Then
                cmdAccList.SelectCommand.CommandText = strSQL
                cmdAccList.SelectCommand.Parameters.AddWithValue("@AccountTypeID", DDAcctype.SelectedValue)
                cmdAccList.SelectCommand.Parameters.AddWithValue("@AccountID", TreeView1.SelectedNode.Value)
                'As a new sub account type changed, the SubAccount table got new values in dataset,
                'Account type are assigned to the selected account id

                If (Not dsAccList.Tables("SubAccount") Is Nothing) Then
                    dsAccList.Tables("SubAccount").Clear()
                End If
                cmdAccList.Fill(dsAccList, "SubAccount")

                DDSubAcctOf.Items.Clear()
                DDSubAcctOf.DataSource = Nothing
                DDSubAcctOf.DataSource = dsAccList.Tables("SubAccount")
                DDSubAcctOf.DataBind()
                DDSubAcctOf.DataValueField = "AccountID"
                DDSubAcctOf.DataTextField = "Name"
                DDSubAcctOf.Items.Add("")
                DDSubAcctOf.SelectedValue = ""
            Else
                DDSubAcctOf.Items.Clear()
                'For new sub account, the acctypeid is not presented in the table, 
                'so the sub account of named combo goes clear.
                DDSubAcctOf.DataSource = Nothing
                DDSubAcctOf.DataBind()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Loads the selected account into the form and switches to EDIT mode. Save is disabled, Update
    ''' is enabled per permission, and the account number is locked.
    ''' </summary>
    Public Sub fp_EditMode()
        Dim strSQL As String = String.Empty
        Dim dtmDate As Date
        Dim cmdEdit As OleDbCommand
        Dim odrEdit As OleDbDataReader
        Try
            ' ACC_MODE is set to "EDIT" first. DDAcctype_SelectedIndexChanged reads it to decide
            ' how to rebuild the parent combo.
            Session("ACC_MODE") = "EDIT"
            strSQL = "SELECT * FROM AccountList WHERE AccountID = ?;"

            cmdEdit = New OleDbCommand(strSQL, Session("CnGlobal"))
            cmdEdit.Parameters.AddWithValue("@AccountID", TreeView1.SelectedNode.Value)
            odrEdit = cmdEdit.ExecuteReader
            While odrEdit.Read()
                'Populate the accounttype,parentaccount id & account id in the form
                DDAcctype.SelectedValue = odrEdit(1)
                fp_setSubAccoutnOfCombo()
                ' Appending "" turns a DBNull into an empty string.
                txtaccno.Text = odrEdit(0) & "" 'accountid
                txtaccname.Text = odrEdit(2) & ""
                DDSubAcctOf.SelectedValue = IIf(IsDBNull(odrEdit(3)), "", odrEdit(3))
                txtaccDescrpsn.Text = odrEdit(4) & ""
                ' FormatCurrency formats the balance using the current culture's currency format.
                txtaccBlnc.Text = FormatCurrency(odrEdit(5) & "")
                chkinactive.Checked = CBool(CStr(CBool(odrEdit("IsInActive"))) & "")


                If Not IsDBNull(odrEdit("OpenBalanceDate")) Then
                    ' Day and month are set directly. The year goes through
                    ' gf_HandleMissingComboItem.
                    dtmDate = CType(odrEdit("OpenBalanceDate"), Date)
                    cmbDay.SelectedValue = dtmDate.Day
                    cmbMonth.SelectedValue = dtmDate.Month
                    gf_HandleMissingComboItem(cmbYear, dtmDate.Year.ToString)
                Else
                    ' A NULL opening balance date shows the placeholders. On save, those fall back
                    ' to today.
                    cmbDay.SelectedValue = "DD"
                    cmbMonth.SelectedValue = "MM"
                    cmbYear.SelectedValue = "YYYY"
                End If
            End While
            odrEdit.Close()
            odrEdit = Nothing

            ' The delete confirm is attached only now, when a record is actually loaded.
            fp_SetControlAttributesWhileEdit()
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            cmdUpdate.Enabled = Session("giCOA_AllowUpdate")
            lnkUpdate.Enabled = Session("giCOA_AllowUpdate")

            ' The account number is the key matched by WHERE AccountID=? in fp_update, so it
            ' cannot be edited here.
            txtaccno.Enabled = False

        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), "Alert Message", "<script language=Javascript> alert('" & ex.Message.ToString() & "'); </script>")
        End Try
    End Sub

    ''' <summary>
    ''' The existing confirm is removed first, so a disabled Delete button does not keep a prompt
    ''' from an earlier request.
    ''' </summary>
    Sub fp_SetControlAttributesWhileEdit()
        'To reset onclick
        cmdDelete.Attributes.Remove("onclick")
        lnkDelete.Attributes.Remove("onclick")

        If cmdDelete.Enabled = True Then
            cmdDelete.Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the selected row?');")
            lnkDelete.Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the selected row?');")
        End If
    End Sub

    Protected Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        ''*************************************************************************************************
        ''*************************************************************************************************
        '' PROCEDURE        :           cmdNew_Click
        '' DESCRIPTION      :           Fill the account fields on clicking new button
        '' PARAMETERS       :           N/A
        '' RETURNS          :           N/A
        '' REQ PROCEDURES   :           fp_NewAccount
        ''*************************************************************************************************
        ''*************************************************************************************************

        fp_NewAccount()

    End Sub

    Protected Sub LnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkNew.Click
        fp_NewAccount()
    End Sub
    ''' <summary>
    ''' Shared by cmdNew_Click, LnkNew_Click, Page_Load, fp_saveRecord and fp_DeleteAccount to reset
    ''' the form into NEW mode.
    ''' </summary>
    Sub fp_NewAccount()
        'This is added to provide handling ability for both image and linkbuttons to fire the same event.
        ''*************************************************************************************************
        ''*************************************************************************************************
        '' PROCEDURE; Sub fp_NewAccount
        '' DESCRIPTION: Workhorse for newing account. (previously located in cmdnew_click)
        '' required1:  fp_FillAccountTypesCombo
        ''*************************************************************************************************
        ''*************************************************************************************************

        Try
            Session("ACC_MODE") = "NEW"
            ' Refilling the combos also resets the parent list to its initial set and selects the
            ' blank entry.
            fp_FillAccountTypesCombo()
            If Not TreeView1.SelectedValue = "" Then
                ' Deselects the tree node so later code that tests TreeView1.SelectedValue sees no
                ' account selected.
                TreeView1.SelectedNode.Selected = False
            End If
            txtaccno.Text = ""
            txtaccname.Text = ""
            txtaccDescrpsn.Text = ""
            ' The date combos are set to today. On the first load, this happens before
            ' gp_FillDateDropdowns fills them, and any failure is swallowed.
            cmbDay.SelectedValue = Today.Day()
            cmbMonth.SelectedValue = Today.Month()
            cmbYear.SelectedValue = Today.Year()
            txtaccBlnc.Text = "0"
            DDSubAcctOf.SelectedValue = ""
            chkinactive.Checked = False
            txtaccname.Focus()
            ' Save follows the add permission. Update is disabled because no existing account is
            ' loaded.
            cmdSave.Enabled = Session("giCOA_AllowAddNew")
            lnkSave.Enabled = Session("giCOA_AllowAddNew")

            If cmdDelete.HasAttributes Then
                cmdDelete.Attributes.Remove("onclick")
                lnkDelete.Attributes.Remove("onclick")
            End If
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            txtaccno.Enabled = True
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selected account only if the database shows no account using it as a parent, so
    ''' sub accounts must be deleted first.
    ''' </summary>
    Private Sub fp_DeleteAccount()
        Dim strAccountID As String
        Dim strdbquery As String = String.Empty
        Dim intErrNum As Short = 0
        If TreeView1.SelectedValue = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), "Alert Message", "<script language=Javascript> alert('Select a record to delete'); </script>")
            Exit Sub
        Else
            strAccountID = TreeView1.SelectedNode.Value
            If Not strAccountID = "" Then
                ' The child check runs against the database, not the tree, so children that have
                ' not been loaded into the tree still block the delete.
                strdbquery = "SELECT COUNT(ParentAccountID) FROM AccountList WHERE ParentAccountID = '" & strAccountID.Trim().Replace("'", "''") & "';"
                If Not gf_ExecuteQueryScalar(strdbquery, Session("CnGlobal")) = "0" Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), "Alert Message", "<script language=Javascript> alert('Cannot delete Account because Of Assocaited sub-accounts." & "\n Delete the sub account(s) first.'); </script>")
                Else
                    Try
                        'Delete the record
                        intErrNum = gf_DeleteRecord(strAccountID.Trim(), "AccountID", "AccountList", Session("gs_DataProvider"), CType(Session("cnGlobal"), OleDbConnection))
                        ' A return of 0 from gf_DeleteRecord shows the success status text. The
                        ' audit entry and the refresh run in either case.
                        If intErrNum = 0 Then
                            Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), "Alert Message", "<script language=Javascript>window.status='Data Deleted Successfully';</script>")
                        End If
                        'Write to Audit Trial
                        Call WriteToEventLogFile(CStr(Session("gs_UserID").ToString), "Chart of Accounts", "Delete", gf_CleanString(txtaccno.Text.Trim))
                        'End of Audit Trial

                        PopulateRootLevel()
                        ' After a delete, the form goes back to NEW mode with no node selected.
                        fp_NewAccount()
                    Catch ex As Exception
                    End Try
                End If

            End If
        End If
    End Sub

    Protected Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        ' Unlike the link-button version, the image button also re-selects the node after the
        ' update.
        fp_update()

        If Not TreeView1.SelectedValue = "" Then
            TreeView1.SelectedNode.Selected = True
        End If
    End Sub

    Protected Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        fp_update()
    End Sub

    Protected Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        fp_DeleteAccount()
    End Sub

    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        fp_DeleteAccount()
    End Sub

    Protected Sub CmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles CmdClose.Click
        ' Both close handlers register the same client call to LogoutNavigator.
        Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        ' Both print handlers open the same report title.
        gp_OpenReport("Chart Of Accounts File(List)", Session, Me.Page, True, False)
    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        gp_OpenReport("Chart Of Accounts File(List)", Session, Me.Page, True, False)
    End Sub


    ''' <summary>
    ''' Runs after all event handlers. Save and Update are hidden whenever they ended up disabled,
    ''' and each link button follows its image button's enabled state.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender

        cmdSave.Visible = cmdSave.Enabled
        lnkSave.Visible = cmdSave.Enabled
        cmdUpdate.Visible = cmdUpdate.Enabled
        lnkUpdate.Visible = cmdUpdate.Enabled

    End Sub

#End Region
End Class
