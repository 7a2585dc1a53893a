' Converts a budget into an estimate by copying its Budget row, and then its BudgetActivity and
' BudgetExpense rows, under a new ID that the user types in. Page_Load rejects expired sessions
' and wires up client script on the first request; either OK control calls fp_SaveEstimate.
' fp_SaveEstimate checks permissions again through fp_EstimateSecurity, validates the ID, rejects
' duplicates through ff_DuplicatebudgetID, inserts the copied budget row, and then calls
' fp_Add_Budget_Services_Expenses once for services and once for expenses. Blank activity or
' expense IDs become GEN:MISC, and fp_addMiscAct or fp_addMiscExp creates that master record when
' it doesn't exist yet. All database work uses the OleDbConnection stored in Session("cnGlobal").
Imports System.data
Imports System.Math
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic.DateAndTime

Partial Class ConvertBudgettoEstimate
    Inherits System.Web.UI.Page
    Private designerPlaceholderDeclaration As System.Object
    ''' <summary>
    ''' Only ff_DuplicatebudgetID assigns this command, and it disposes and clears it itself, so the
    ''' Nothing check in fp_SaveEstimate's Finally normally finds nothing to do.
    ''' </summary>
    Dim cmd As OleDbCommand
    ''' <summary>
    ''' Shared by fp_SaveEstimate and ff_DuplicatebudgetID, which both overwrite it;
    ''' fp_Add_Budget_Services_Expenses has a parameter of the same name that hides this field.
    ''' </summary>
    Dim sSql As String
    ''' <summary>
    ''' Holds the Budget rows filled in fp_SaveEstimate: the source row plus the added copy.
    ''' </summary>
    Dim dt As DataTable
    ''' <summary>
    ''' The source budget ID from the "Budgetid" query string, used as the filter for every copy
    ''' query.
    ''' </summary>
    Dim BudgetName As String

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' When Session("ID") differs from the current SessionID, the timeout message is written and
    ''' Response.End stops the request, so nothing below runs.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' Read again on every request, postbacks included, because page fields don't survive
        ' between requests.
        BudgetName = Request.QueryString("Budgetid")
        gp_AddGlobalClientVar(Me.Page)
        If Not IsPostBack Then
            cmdEstimateHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/convert_budget_to_estimate.htm',false)")
            lnkEstimateHelp.Attributes.Add("href", "javascript:DisplayHelp('/convert_budget_to_estimate.htm',false)")
            txtEstimateID.Attributes.Add("onblur", "javascript:CleanString(this)")
            txtEstimateID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
            txtEstimateDesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
            cmdEstimateCancel.Attributes.Add("onclick", "javascript:window.close()")
            lnkEstimateCancel.Attributes.Add("onclick", "javascript:window.close()")
            txtMarkupSer.Attributes.Add("onkeyup", "javascript:validate('txtMarkupSer')")
            txtMarkupExp.Attributes.Add("onBlur", "javascript:validate('txtMarkupExp')")
            ' Can end the response with the permission message before the OK handlers below are
            ' wired.
            fp_EstimateSecurity(Session("gs_UserID").ToString)
            cmdEstimateOk.Attributes.Add("onclick", "javascript:ShowEstimateScreenOnSave()")
            lnkEstimateOk.Attributes.Add("onclick", "javascript:ShowEstimateScreenOnSave()")
        End If
    End Sub
    ''' <summary>
    ''' Sets fixed widths on the ID, description and two markup text boxes.
    ''' </summary>
    Private Sub fp_MacSettings()
        txtEstimateID.Style.Add("width", "240")
        txtEstimateDesc.Style.Add("width", "240")
        txtMarkupSer.Style.Add("width", "150")
        txtMarkupExp.Style.Add("width", "150")
    End Sub
    ''' <summary>
    ''' Both OK controls, image button and link, run the same save.
    ''' </summary>
    Private Sub cmdEstimateOk_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdEstimateOk.Click
        fp_SaveEstimate()
    End Sub

    Private Sub lnkEstimateOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkEstimateOk.Click
        fp_SaveEstimate()
    End Sub
    ''' <summary>
    ''' Starts with both session flags true and all ten slots set to 1, which is what applies when
    ''' security is off. With security on, it fetches the pipe-delimited code for screen 33, fills
    ''' empty fields with 1 and reads every second character into the slots. Example: "|1||0|"
    ''' becomes "|1|1|0|", then "1|1|0", so slots 0, 1 and 2 get 1, 1 and 0. Slot 0 controls use of
    ''' the screen and slot 3 controls adding.
    ''' </summary>
    Public Sub fp_EstimateSecurity(ByVal UID As String)
        Dim lv_i As Int16
        Dim lv_Coun_i As Int16

        Dim lv_secCode As String
        Dim bytSecArr(9) As Byte

        '--- Set all access to true
        Session("AllowToUse_Estimate") = True
        Session("AllowAddNew_Estimate") = True

        For lv_i = 0 To 9
            bytSecArr(lv_i) = "1"
        Next

        If Session("gb_SecurityOn") = True Then
            '--- Get the security Code
            lv_secCode = gf_GetSecuritySettings(33, UID, Session("cnGlobal"), True, False)

            ' Three passes are used because one pass misses adjacent empty fields: "|||" becomes
            ' "|1||" after the first Replace and needs another pass.
            lv_secCode = lv_secCode.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' Drops the leading pipe and also the last character, which is taken to be the closing
            ' pipe.
            If Left(lv_secCode, 1) = "|" Then lv_secCode = Mid(lv_secCode, 2, lv_secCode.Length - 2)
            '--- Set each position of the byte array
            For lv_i = 0 To Len(Trim(lv_secCode)) - 1 Step 2
                ' The empty Catch blocks swallow the index error past slot 9, so codes beyond ten
                ' are ignored. A character that can't convert to Byte leaves that slot at 1.
                Try
                    bytSecArr(lv_Coun_i) = "1"
                Catch
                End Try
                Try
                    bytSecArr(lv_Coun_i) = lv_secCode.Substring(lv_i, 1)
                Catch
                End Try
                lv_Coun_i = lv_Coun_i + 1
            Next

            '--- If User doesn't have access to the screen
            If bytSecArr(0) = 0 Then Session("AllowToUse_Estimate") = False

            ' Access is refused when either this screen's slot or the separate
            ' Session("MainSecurity_ESTIMATE") flag is false.
            If Session("AllowToUse_Estimate") = False Or Session("MainSecurity_ESTIMATE") = False Then
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            If bytSecArr(3) = 0 Then Session("AllowAddNew_Estimate") = False

            ' The OK controls are enabled only when the add-new slot allows it.
            cmdEstimateOk.Enabled = Session("AllowAddNew_Estimate")
            lnkEstimateOk.Enabled = Session("AllowAddNew_Estimate")
        End If
    End Sub
    ''' <summary>
    ''' Validates the input, then copies the budget and its child rows; any exception becomes a
    ''' single generic alert.
    ''' </summary>
    Private Sub fp_SaveEstimate()
        Dim lv_CurrentDate As DateTime

        lv_CurrentDate = DateTime.Now()
        ' Checks permissions again on postback, because Page_Load only runs the check on the first
        ' request.
        fp_EstimateSecurity(Session("gs_UserID").ToString)
        If Session("AllowAddNew_Estimate") = False Then Exit Sub
        If BudgetName = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ConvertBudgettoEstimate), "Alert Message", "<script language=Javascript> alert('There is no " & Session("Budget_CustomLabel") & " to convert')</script>")
            Exit Sub
        End If
        If txtEstimateID.Text = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ConvertBudgettoEstimate), "Alert Message", "<script language=Javascript> alert('you must enter an " & Session("Estimate_CustomLabel") & " ID first.')</script>")
            Exit Sub
        End If
        ' Also rejects IDs containing an apostrophe or a dot, and IDs made only of spaces, which
        ' pass the empty check above.
        If InStr(txtEstimateID.Text, "'") > 0 Or InStr(txtEstimateID.Text, ".") > 0 Or txtEstimateID.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ConvertBudgettoEstimate), "Alert Message", "<script language=Javascript> alert('Status: Please enter a valid " & Session("Estimate_CustomLabel") & "ID.') </script>")
            Exit Sub
        End If
        ' ff_DuplicatebudgetID registers its own alert and also returns True when its query fails,
        ' so the save stops in both cases.
        If ff_DuplicatebudgetID(txtEstimateID.Text) Then
            Exit Sub
        End If

        Try


            ' OleDb matches ? placeholders by position, so the name passed to AddWithValue has no
            ' effect on binding.
            sSql = "SELECT Budget.* " & _
            "FROM Budget WHERE BudgetID=?;"

            Dim da As New OleDb.OleDbDataAdapter(sSql, CType(Session("cnGlobal"), OleDbConnection))
            da.SelectCommand.Parameters.AddWithValue("BudgetID", BudgetName & "")
            dt = New DataTable
            Dim custCB As OleDbCommandBuilder
            ' The command builder generates the INSERT that da.Update uses for the added row.
            custCB = New OleDbCommandBuilder(da)
            da.Fill(dt)
            Dim dr As DataRow
            dr = dt.NewRow
            ' Copies every column of the first returned row. If the budget isn't found, Rows(0)
            ' throws and the Catch shows the generic error.
            dr.ItemArray = dt.Rows(0).ItemArray
            dr("BudgetID") = txtEstimateID.Text
            dr("BudgetGroupDesc") = txtEstimateDesc.Text
            ' -1 is the True value this file writes into its flag columns, as ExpBillable does
            ' below.
            dr("IsEstimate") = -1
            dr("IsLocked") = 0
            dr("Status") = "Active"
            dr("EmployeeID") = dt.Rows(0)("EmployeeID")
            dt.Rows.Add(dr)

            ' Only the new row is in the Added state, so the Update inserts that row and leaves
            ' the source row alone.
            da.Update(dt)

            ' Child rows are copied after the parent row is saved. An exception in either call
            ' goes to the Catch below, and rows already saved are kept.
            sSql = "Select * from BudgetActivity where BudgetID =?"
            fp_Add_Budget_Services_Expenses(sSql, "AddService")
            sSql = "Select * from BudgetExpense where BudgetID =?"
            fp_Add_Budget_Services_Expenses(sSql, "AddExpense")

            ' When the posted hidden field is 1, the window closes, the opener's RefreshOpener is
            ' tried, and the new ID is kept in session.
            If Request.Form("HiddenShowEstimate") = 1 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ConvertBudgettoEstimate), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
                Session("NewCreatdEstimateIDFrmBudget") = txtEstimateID.Text.Trim()
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(ConvertBudgettoEstimate), "Alert Message", "<script language =javascript>window.close()</script>")
            End If

        Catch ex As Exception

            Page.ClientScript.RegisterClientScriptBlock(GetType(ConvertBudgettoEstimate), "Alert Message", "<script language =javascript>alert('Error! While Saving Record')</script>")

        Finally
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            ' Both inputs are cleared whether or not the save succeeded.
            txtEstimateID.Text = ""
            txtEstimateDesc.Text = ""
        End Try
    End Sub
    ''' <summary>
    ''' Appends a copy of each row that belongs to BudgetName to the same table, with a fresh Guid
    ''' in the first column, the new ID as BudgetID, and EmployeeID and EGID blanked. Ser_Exp
    ''' selects the service rules ("AddService") or the expense rules ("AddExpense"). Source rows
    ''' are left unchanged.
    ''' </summary>
    Private Sub fp_Add_Budget_Services_Expenses(ByVal sSql As String, ByVal Ser_Exp As String)
        'Insert into Estimate_Activity and/or Estimate_Expense
        Dim da As New OleDb.OleDbDataAdapter(sSql, CType(Session("cnGlobal"), OleDbConnection))
        da.SelectCommand.Parameters.AddWithValue("BudgetID", BudgetName & "")
        Dim rowActEst As DataRow
        Dim dtEstActExp As New DataTable
        Dim custCB As OleDbCommandBuilder
        custCB = New OleDbCommandBuilder(da)
        da.Fill(dtEstActExp)
        Dim lv_MarkupVal As String
        Dim lv_MarkupPerc As Double
        Dim lv_ServBACoustRate As String
        Dim lv_RecCount As Integer
        Dim lv_Count As Integer

        lv_RecCount = dtEstActExp.Rows.Count
        If lv_RecCount > 0 Then
            For lv_Count = 0 To lv_RecCount - 1
                rowActEst = dtEstActExp.NewRow
                rowActEst.ItemArray = dtEstActExp.Rows(lv_Count).ItemArray
                ' The copy must not reuse the source row's value in its first column, so it gets a
                ' new Guid.
                rowActEst.Item(0) = System.Guid.NewGuid
                rowActEst.Item("BudgetID") = txtEstimateID.Text
                rowActEst.Item("EmployeeID") = ""
                rowActEst.Item("EGID") = ""
                If Ser_Exp = "AddService" Then
                    ' Runs for each blank row, but fp_addMiscAct returns at once when GEN:MISC
                    ' already exists.
                    If rowActEst.Item("ActivityID") & "" = "" Then
                        rowActEst.Item("ActivityID") = "GEN:MISC"
                        fp_addMiscAct()
                    End If
                    ' The service markup is a percentage of hours: 8 hours with a markup of 25
                    ' gives 8 + 8 × 0.25 = 10. A blank or empty value counts as 0.
                    lv_MarkupVal = rowActEst.Item("BAHours") & ""
                    If lv_MarkupVal = "" Then lv_MarkupVal = 0
                    If txtMarkupSer.Text.Trim() <> "" Then
                        lv_MarkupPerc = gf_ConvertUSNumToGlobalDecimal(txtMarkupSer.Text.Trim())
                        lv_MarkupVal = lv_MarkupVal + (lv_MarkupVal * (lv_MarkupPerc / 100))
                    End If
                    rowActEst.Item("BAHours") = lv_MarkupVal
                    ' An empty cost rate is stored as 0 instead of being left empty.
                    lv_ServBACoustRate = rowActEst.Item("BACostRate") & ""
                    If lv_ServBACoustRate = "" Then
                        lv_ServBACoustRate = 0
                        rowActEst.Item("BACostRate") = 0
                    End If
                End If
                If Ser_Exp = "AddExpense" Then
                    If rowActEst.Item("ExpID") & "" = "" Then
                        rowActEst.Item("ExpID") = "GEN:MISC"
                        fp_addMiscExp()
                    End If
                    Dim lv_ExpMarkupVal As String
                    Dim lv_ExpMarkupPerc As Double
                    ' The expense markup is added as points, not as a percentage: a BEMarkup of 10
                    ' with a markup of 5 gives 15.
                    lv_ExpMarkupVal = rowActEst.Item("BEMarkup") & ""
                    If lv_ExpMarkupVal = "" Then lv_ExpMarkupVal = 0
                    If txtMarkupExp.Text.Trim() <> "" Then
                        lv_ExpMarkupPerc = gf_ConvertUSNumToGlobalDecimal(txtMarkupExp.Text.Trim())
                        lv_ExpMarkupVal = lv_ExpMarkupVal + lv_ExpMarkupPerc
                    End If
                    rowActEst.Item("BEMarkup") = lv_ExpMarkupVal
                End If
                dtEstActExp.Rows.Add(rowActEst)
            Next
            ' Runs only when source rows exist, so an empty budget adds nothing.
            da.Update(dtEstActExp)
        End If
        dtEstActExp = Nothing
    End Sub
    ''' <summary>
    ''' Creates the GEN:MISC expense only when the count is 0. The query "where 1=2" returns no rows
    ''' but does supply the column schema that NewRow needs. Exceptions are rethrown so they reach
    ''' fp_SaveEstimate's Catch.
    ''' </summary>
    Private Sub fp_addMiscExp()
        Dim dtExpMisc As New DataTable
        Dim mainCBE As OleDbCommandBuilder
        Dim cmdExpMisc As New OleDbCommand("Select count(*)from Expense where ExpID='GEN:MISC'", Session("cnGlobal"))
        Dim daExpMisc As OleDbDataAdapter
        Dim lv_ExpID As String = Nothing
        Dim rowExpMisccf As DataRow

        Try
            If cmdExpMisc.ExecuteScalar > 0 Then Exit Sub

            daExpMisc = New OleDbDataAdapter("Select * from Expense where 1=2", CType(Session("cnGlobal"), OleDbConnection))
            mainCBE = New OleDbCommandBuilder(daExpMisc)
            daExpMisc.Fill(dtExpMisc)
            rowExpMisccf = dtExpMisc.NewRow
            lv_ExpID = "GEN:MISC"
            rowExpMisccf.Item("ExpID") = "GEN:MISC"
            rowExpMisccf.Item("ExpCode") = "GEN"
            rowExpMisccf.Item("ExpSub") = "MISC"
            rowExpMisccf.Item("ExpBillable") = -1
            rowExpMisccf.Item("ExpDescription") = "MISCELLANEOUS"
            rowExpMisccf.Item("Tax1_Rate") = 0
            rowExpMisccf.Item("Tax2_Rate") = 0
            rowExpMisccf.Item("Tax3_Rate") = 0
            rowExpMisccf.Item("ExpCost") = 0
            rowExpMisccf.Item("Reimbursable") = 0
            rowExpMisccf.Item("ExpMarkup") = 0
            rowExpMisccf.Item("IsInActive") = 0
            dtExpMisc.Rows.Add(rowExpMisccf)
            daExpMisc.Update(dtExpMisc)

            ' Called with the new expense ID after it has been inserted.
            gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), lv_ExpID, "Expense", Session("gs_DataProvider"), "")
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as fp_addMiscExp, for the GEN:MISC activity record.
    ''' </summary>
    Private Sub fp_addMiscAct()
        Dim dtActMisc As New DataTable
        Dim mainCBE As OleDbCommandBuilder
        Dim cmdActMisc As New OleDbCommand("Select count(*)from Activity where ActivityID='GEN:MISC'", Session("cnGlobal"))
        Dim daActMisc As OleDbDataAdapter
        Dim rowActMiscef As DataRow
        Try
            If cmdActMisc.ExecuteScalar > 0 Then Exit Sub

            daActMisc = New OleDbDataAdapter("Select * from Activity where 1=2", CType(Session("cnGlobal"), OleDbConnection))
            mainCBE = New OleDbCommandBuilder(daActMisc)
            daActMisc.Fill(dtActMisc)
            rowActMiscef = dtActMisc.NewRow
            rowActMiscef.Item("ActivityID") = "GEN:MISC"
            rowActMiscef.Item("ActivityCode") = "GEN"
            rowActMiscef.Item("ActivitySub") = "MISC"
            rowActMiscef.Item("ActivityBillable") = -1
            rowActMiscef.Item("ActivityDescription") = "MISCELLANEOUS"
            rowActMiscef.Item("Tax1_Rate") = 0
            rowActMiscef.Item("Tax2_Rate") = 0
            rowActMiscef.Item("Tax3_Rate") = 0
            rowActMiscef.Item("AC_CostRate") = 0
            rowActMiscef.Item("AC_BillRate") = 0
            rowActMiscef.Item("AC_MinHours") = 0
            rowActMiscef.Item("IsInActive") = 0
            rowActMiscef.Item("AC_MinHours") = 0
            rowActMiscef.Item("OTBR") = 0
            dtActMisc.Rows.Add(rowActMiscef)
            daActMisc.Update(dtActMisc)
            gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), "GEN:MISC", "Activity", Session("gs_DataProvider"), "")
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Returns True, which stops the save, when the Budget table already holds this ID or when the
    ''' count query fails; each case registers its own alert.
    ''' </summary>
    Function ff_DuplicatebudgetID(ByVal lv_NewId As String) As Boolean
        sSql = "Select count(*) from Budget where BudgetID =?"
        Try
            cmd = New OleDbCommand(sSql, Session("cnGlobal"))
            cmd.Parameters.AddWithValue("BudgetID", lv_NewId & "")
            If cmd.ExecuteScalar > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ConvertBudgettoEstimate), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate " & Session("Estimate_CustomLabel") & "ID. " & Session("Estimate_CustomLabel") & "ID must be a unique value.'); </script>")
                ff_DuplicatebudgetID = True
            Else
                ff_DuplicatebudgetID = False
            End If
        Catch
            Page.ClientScript.RegisterClientScriptBlock(GetType(ConvertBudgettoEstimate), "Alert Message", "<script language =javascript>alert('Error! While Saving Record')</script>")
            ff_DuplicatebudgetID = True
        Finally
            ' Disposes the shared command and clears it, so the Finally in fp_SaveEstimate skips
            ' it.
            cmd.Dispose()
            cmd = Nothing
        End Try
    End Function
End Class
