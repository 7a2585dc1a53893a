' Holds one user's manual invoice working state in the session and loads the lookup lists the page
' binds to. Each list property is created empty on first read, and the number and flag properties
' fall back to 0 or False until set. fp_CreateDataStructure builds or empties the session
' invoice-line table and drops the cached project, budget and estimate tables, so the next
' populate calls query the database again. Those calls store their table in the session only on
' success and report failures as a browser alert instead of raising them. fp_SaveDisplaySettings
' stores the chosen date range per user.
Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Kept in the session, so each user's requests read and write their own lists and values.
    ''' </summary>
    Private ReadOnly Property fs_MIDescription() As ArrayList
        Get
            Return fp_SessionList("ManInv_MIDescription")
        End Get
    End Property
    ''' <summary>
    ''' The getter has no setter, so callers change the list in place; each read within a session
    ''' returns the same ArrayList object that fp_SessionList stored.
    ''' </summary>
    Private ReadOnly Property fs_MIAmt() As ArrayList
        Get
            Return fp_SessionList("ManInv_MIAmt")
        End Get
    End Property
    Private ReadOnly Property fs_MITotalAmt() As ArrayList
        Get
            Return fp_SessionList("ManInv_MITotalAmt")
        End Get
    End Property
    Private ReadOnly Property fd_MITax() As ArrayList
        Get
            Return fp_SessionList("ManInv_MITax")
        End Get
    End Property
    Private ReadOnly Property fs_PercentComplete() As ArrayList
        Get
            Return fp_SessionList("ManInv_PercentComplete")
        End Get
    End Property
    Private ReadOnly Property fd_MITaxAmt() As ArrayList
        Get
            Return fp_SessionList("ManInv_MITaxAmt")
        End Get
    End Property
    Private ReadOnly Property fd_MITot() As ArrayList
        Get
            Return fp_SessionList("ManInv_MITot")
        End Get
    End Property
    Private ReadOnly Property fd_MIPercentCompleteToTal() As ArrayList
        Get
            Return fp_SessionList("ManInv_MIPercentCompleteToTal")
        End Get
    End Property

    Private ReadOnly Property fs_ItemID() As ArrayList
        Get
            Return fp_SessionList("ManInv_ItemID")
        End Get
    End Property
    Private ReadOnly Property fs_ItemType() As ArrayList
        Get
            Return fp_SessionList("ManInv_ItemType")
        End Get
    End Property
    Private ReadOnly Property fd_Units() As ArrayList
        Get
            Return fp_SessionList("ManInv_Units")
        End Get
    End Property
    Private ReadOnly Property fd_Rate() As ArrayList
        Get
            Return fp_SessionList("ManInv_Rate")
        End Get
    End Property
    Private ReadOnly Property f_AL_IncomeAccountID() As ArrayList
        Get
            Return fp_SessionList("ManInv_AL_IncomeAccountID")
        End Get
    End Property
    Private ReadOnly Property f_AL_ExpenseAccountID() As ArrayList
        Get
            Return fp_SessionList("ManInv_AL_ExpenseAccountID")
        End Get
    End Property

    Private ReadOnly Property fb_ExpFlag() As ArrayList
        Get
            Return fp_SessionList("ManInv_ExpFlag")
        End Get
    End Property
    Private ReadOnly Property fb_Memo() As ArrayList
        Get
            Return fp_SessionList("ManInv_Memo")
        End Get
    End Property

    ''' <summary>
    ''' Before anything is stored, CDbl of an empty session value gives 0, so a first read returns 0
    ''' rather than failing; the Boolean property below likewise reads False.
    ''' </summary>
    Private Property fi_CurrentPRA() As Double
        Get
            Return CDbl(Session("ManInv_CurrentPRA"))
        End Get
        Set(ByVal value As Double)
            Session("ManInv_CurrentPRA") = value
        End Set
    End Property
    Private Property fi_CurrentCRA() As Double
        Get
            Return CDbl(Session("ManInv_CurrentCRA"))
        End Get
        Set(ByVal value As Double)
            Session("ManInv_CurrentCRA") = value
        End Set
    End Property
    Private Property fb_IsTEELEdited() As Boolean
        Get
            Return CBool(Session("ManInv_IsTEELEdited"))
        End Get
        Set(ByVal value As Boolean)
            Session("ManInv_IsTEELEdited") = value
        End Set
    End Property

    ''' <summary>The session's own list under this key; an empty one is stored the first time.</summary>
    Private Function fp_SessionList(ByVal as_Key As String) As ArrayList
        ' A value is stored under the key the first time, so later reads and every caller share
        ' one list instead of getting a fresh one each time.
        If Session(as_Key) Is Nothing Then Session(as_Key) = New ArrayList
        Return Session(as_Key)
    End Function


#Region "   Procedures   "

    ''' <summary>
    ''' The query result is not bound to a control here; it is kept in ViewState("AccountIDs"), and
    ''' on failure that entry keeps whatever it held before.
    ''' </summary>
    Public Sub fp_FillAccountCombos()
        Dim strSQLExpense As String
        Dim ExcMess As Exception

        Try

            ' ActName joins account name and account type name with " |. ", so an account with
            ' name N and type T shows as "N |. T".
            strSQLExpense = "SELECT AccountList.AccountID as ID, AccountList.AccountName  + ' |. ' + AccountTypeList.AccountTypeName AS ActName "
            ' Accounts whose IsInActive is -1 are left out; a NULL IsInActive also fails the <>
            ' test under SQL comparison rules.
            strSQLExpense = strSQLExpense & "FROM AccountTypeList INNER JOIN AccountList ON (AccountTypeList.AccountTypeID = AccountList.AccountTypeID AND AccountList.IsInActive <>-1)"
            strSQLExpense = strSQLExpense & "ORDER BY AccountTypeList.AccountTypeName, AccountList.AccountName;"

            ViewState("AccountIDs") = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), strSQLExpense, 0, 10, Session("MaximumRecords"), True)

        Catch ExcMess
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "AccountLoadError", "<script language=Javascript> alert('The account list could not be loaded.') </script>")

        End Try
    End Sub

    ''' <summary>
    ''' Errors here are caught and ignored, so a failed save leaves the previous setting in place
    ''' without telling the user.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Dim strDispSettings, strDateFrom, strDateTo, strUserID As String
        Dim exc As Exception

        Try

            ' The user ID is upper-cased, matching the UCase key used when PROJ_FILTERS is read,
            ' so settings for one user are found whatever case they logged in with.
            strUserID = Session("gs_UserID").ToUpper
            strDateFrom = gf_ConvertDateToString(ddTEDayFrom.SelectedValue, ddTEMonthFrom.SelectedValue, ddTEYearFrom.SelectedValue)
            strDateTo = gf_ConvertDateToString(ddTEDayTo.SelectedValue, ddTEMonthTo.SelectedValue, ddTEYearTo.SelectedValue)

            ' The stored value is the from date, a comma, then the to date, in whatever string
            ' form gf_ConvertDateToString returns.
            strDispSettings = strDateFrom
            strDispSettings += "," & strDateTo

            gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "MI_DisplaySettings", strDispSettings, True, strUserID)

        Catch exc

        End Try

    End Sub

    ''' <summary>
    ''' The first call creates the 14-column line table and keeps it in the session; later calls
    ''' reuse that same table object.
    ''' </summary>
    Private Sub fp_CreateDataStructure()
        If Session("MInvmyTable") Is Nothing Then
            f_dtManInv = New DataTable
            f_dtManInv.Columns.Add("Description", Type.GetType("System.String"))
            f_dtManInv.Columns.Add("Amount", Type.GetType("System.Decimal"))
            f_dtManInv.Columns.Add("PercentComplete", Type.GetType("System.Double"))
            f_dtManInv.Columns.Add("Taxpercent", Type.GetType("System.Double"))
            f_dtManInv.Columns.Add("TaxAmt", Type.GetType("System.Decimal"))
            f_dtManInv.Columns.Add("TotalAmt", Type.GetType("System.Decimal"))
            f_dtManInv.Columns.Add("ArrayNum", Type.GetType("System.String"))
            f_dtManInv.Columns.Add("ExpFlag", Type.GetType("System.Boolean"))
            f_dtManInv.Columns.Add("ManInvItemID", Type.GetType("System.String"))
            f_dtManInv.Columns.Add("ManInvItemType", Type.GetType("System.String"))
            f_dtManInv.Columns.Add("ItemUnits", Type.GetType("System.Decimal"))
            f_dtManInv.Columns.Add("ItemRate", Type.GetType("System.Decimal"))
            f_dtManInv.Columns.Add("IncomeAccountID", Type.GetType("System.String"))
            f_dtManInv.Columns.Add("ExpenseAccountID", Type.GetType("System.String"))
            Session("MInvmyTable") = f_dtManInv
        Else
            f_dtManInv = Session("MInvmyTable")
            ' Clear removes rows but keeps the columns, so code that reads these column names
            ' keeps working after a reset.
            f_dtManInv.Clear()
        End If
        ' Emptying these caches makes fp_PopulateComboBudget and fp_PopulateComboProject query
        ' again on their next call instead of reusing old lists.
        Session("MInvdtProject") = Nothing
        Session("MInvdtBudget") = Nothing
        Session("MInvdtEstimate") = Nothing

    End Sub

    ''' <summary>
    ''' The database is queried only while the session cache is empty; otherwise the cached table is
    ''' rebound to ddBudget.
    ''' </summary>
    Private Sub fp_PopulateComboBudget()
        Dim lb_Check As Boolean
        Dim lo_Dr As OleDb.OleDbDataReader = Nothing
        Dim lo_Cmd As New OleDb.OleDbCommand
        Dim lstr_SQL As String
        Dim o_Row As DataRow

        If Session("MInvdtBudget") Is Nothing Then
            Try
                ' The status test is grouped, so only budgets not marked as estimates are listed.
                lstr_SQL = "SELECT BudgetID FROM Budget WHERE (status IS NULL OR status = 'Active') and isEstimate = 0 ORDER BY BudgetID;"
                With lo_Cmd
                    .Connection = Session("cnGlobal")
                    .CommandType = CommandType.Text
                    .CommandText = lstr_SQL
                End With
                lo_Dr = lo_Cmd.ExecuteReader()
                dtBudget.Clear()
                dtBudget.Load(lo_Dr)
                ' A blank BudgetID row is put first so the drop-down opens with an empty choice;
                ' because the table is cached with this row, rebinding from the session shows it
                ' too.
                o_Row = dtBudget.NewRow
                o_Row.Item("BudgetID") = ""
                dtBudget.Rows.InsertAt(o_Row, 0)
                With ddBudget
                    .DataSource = dtBudget
                    .DataTextField = "BudgetID"
                    .DataValueField = "BudgetID"
                    .DataBind()
                End With
                lb_Check = True
                ' The cache is set only after a successful bind, so after an error the next call
                ' tries the query again.
                Session("MInvdtBudget") = dtBudget
            Catch ex As Exception
                Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "BudgetLoadError", "<script language=Javascript> alert('The budget list could not be loaded.') </script>")
            End Try
        Else
            With ddBudget
                .DataSource = CType(Session("MInvdtBudget"), DataTable)
                .DataTextField = "BudgetID"
                .DataValueField = "BudgetID"
                .DataBind()
            End With
        End If
    End Sub

    ''' <summary>
    ''' This method fills dtProject and the session cache but binds no control; it does nothing
    ''' while the cache is already set.
    ''' </summary>
    Private Sub fp_PopulateComboProject()
        Dim lb_Check As Boolean
        Dim lo_Dr As OleDb.OleDbDataReader = Nothing
        Dim lo_Cmd As New OleDb.OleDbCommand
        Dim lstr_SQL As String

        If Session("MInvdtProject") Is Nothing Then
            Try
                ' With the SQL provider, + returns NULL if any part is NULL, so coalesce keeps the
                ' ID; ProjectID P1 with no name gives "P1 |. ".
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    lstr_SQL = "SELECT   ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID, "
                Else
                    lstr_SQL = "SELECT  ProjectID & "" |. "" & ProjectName  as ID, "
                End If
                lstr_SQL = lstr_SQL + "ProjectID, ProjectCode, ProjectPhase, ProjectName, ClientID, EmployeeID, CliConID, TermID, CurrencyID, "
                lstr_SQL = lstr_SQL + "RetainagePercent, MaxRetainageAmt, ProjectConRetainer, NoTax FROM Project "
                ' Projects are limited to those listed for this user in EmployeeControl with
                ' ControlType 1, unless the skip flag is set, security is off, or the user is
                ' SUPERVISOR in any letter case.
                If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    lstr_SQL = lstr_SQL + " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = ?) EC "
                    ' OLE DB binds ? markers by position, so this parameter must be added before
                    ' the filter IDs below, matching its earlier place in the SQL text.
                    lo_Cmd.Parameters.AddWithValue("?", CStr(Session("gs_UserID")))
                    lstr_SQL = lstr_SQL & " ON Project.ProjectID = EC.ControlID "
                End If
                ' Rows with a NULL ProjectStatus also fail these <> tests and are left out.
                lstr_SQL = lstr_SQL + "WHERE ((ProjectStatus <> 'Hold') AND (ProjectStatus <> 'Canceled')AND (ProjectStatus <> 'Inactive')AND (ProjectStatus <> 'Main')) "
                Dim lstr_Filter = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
                ' A trailing comma is cut, so "'A','B'," becomes "'A','B'".
                If lstr_Filter.EndsWith(",") Then
                    lstr_Filter = lstr_Filter.Substring(0, lstr_Filter.Length - 1)
                End If
                ' The saved filter applies only when the checkbox is ticked; each ID becomes its
                ' own ? placeholder and parameter, so two IDs add "AND ProjectID IN(?,?) ".
                If chkFilters.Checked = True AndAlso lstr_Filter <> "" Then
                    Dim lo_FilterIDs As System.Collections.Generic.List(Of String) = fp_SplitFilterList(lstr_Filter)
                    ' If the setting parses to no IDs, no IN clause is added and every project
                    ' that passes the other tests is listed.
                    If lo_FilterIDs.Count > 0 Then
                        Dim lo_Marks As New System.Collections.Generic.List(Of String)
                        For Each ls_FilterID As String In lo_FilterIDs
                            lo_Marks.Add("?")
                            lo_Cmd.Parameters.AddWithValue("?", ls_FilterID)
                        Next
                        lstr_SQL = lstr_SQL + "AND ProjectID IN(" + String.Join(",", lo_Marks.ToArray()) + ") "
                    End If
                End If
                lstr_SQL = lstr_SQL + "ORDER BY ProjectID;"
                With lo_Cmd
                    .Connection = Session("cnGlobal")
                    .CommandType = CommandType.Text
                    .CommandText = lstr_SQL
                End With
                lo_Dr = lo_Cmd.ExecuteReader()
                dtProject.Clear()
                dtProject.Load(lo_Dr)
                ' On an empty result the cache stays Nothing, so the alert repeats and the query
                ' runs again on the next call.
                If dtProject.Rows.Count = 0 Then
                    '--- Display an error message(no projects have been found)
                    Dim ls_Message As String = "It seems there are no Projects in your company file. Please add at least one Project prior to using Manual Invoice."
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Message", "<script language=Javascript> alert('" & ls_Message & "') </script>")
                    Exit Sub
                End If
                lb_Check = True
                Session("MInvdtProject") = dtProject
            Catch ex As Exception
                Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "ProjectLoadError", "<script language=Javascript> alert('The project list could not be loaded.') </script>")
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Splits a comma list whose items may be single-quoted, with '' inside quotes standing for one
    ''' quote; "'A B', C,,'O''X'" gives A B, C and O'X.
    ''' </summary>
    Private Shared Function fp_SplitFilterList(ByVal as_List As String) As System.Collections.Generic.List(Of String)
        Dim lo_Items As New System.Collections.Generic.List(Of String)
        Dim lo_Item As New System.Text.StringBuilder
        Dim lb_InQuote As Boolean = False
        Dim lb_Quoted As Boolean = False
        Dim i As Integer = 0
        While i < as_List.Length
            Dim c As Char = as_List(i)
            If lb_InQuote Then
                If c = "'"c Then
                    ' A doubled quote inside a quoted item adds one literal quote and skips the
                    ' second quote character, so the item does not close there.
                    If i + 1 < as_List.Length AndAlso as_List(i + 1) = "'"c Then
                        lo_Item.Append("'"c)
                        i += 1
                    Else
                        lb_InQuote = False
                    End If
                Else
                    lo_Item.Append(c)
                End If
            ElseIf c = "'"c Then
                lb_InQuote = True
                ' lb_Quoted makes an item count even if it is empty, so '' yields an empty string
                ' while an empty unquoted slot between commas is dropped.
                lb_Quoted = True
            ElseIf c = ","c Then
                If lb_Quoted OrElse lo_Item.Length > 0 Then lo_Items.Add(lo_Item.ToString())
                lo_Item.Length = 0
                lb_Quoted = False
            ElseIf Not Char.IsWhiteSpace(c) Then
                lo_Item.Append(c)
            End If
            i += 1
        End While
        ' The last item has no comma after it and is added here; text after an unclosed quote is
        ' still added.
        If lb_Quoted OrElse lo_Item.Length > 0 Then lo_Items.Add(lo_Item.ToString())
        Return lo_Items
    End Function

#End Region

End Class
