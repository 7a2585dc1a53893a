' Runs the application's main frame page. It first sends visitors whose session was not set up by
' a login back to the entry page, or to the host application in HOST mode. On the first request it
' then builds the menu bar and picks which inner page to open. fp_ControlAttributes gives each
' menu link its javascript target, and fp_SetDropDownToolbarSecutity then replaces the links for
' features the session does not allow with security alerts, so the two must run in that order. The
' starting page comes from the request's pageLink or pageName parameters, or from the user's saved
' last page, and is opened by a registered startup script that calls the client functions pageLoad
' and pageLoadfromTabs. All state is shared through Session items set elsewhere, including the
' OleDb connection under cnGlobal, and logging out saves the last page when that user setting is
' on before tearing the session down.
Partial Public Class wbFrmMain
    Inherits System.Web.UI.Page
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Runs on every request, postbacks included, but only the first request builds the menu and
    ''' chooses the start page; the unread-message check at the end runs every time.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The session must carry its own SessionID under "ID" before anything else runs; a new or
        ' expired session fails this test. Redirect with True ends the response, so none of the
        ' code below runs for such a visitor.
        If Session.Item("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            ' With Option Strict off, a missing Mode item compares as an empty string, so it is
            ' not "HOST" and the visitor goes to Default.aspx; only HOST mode returns to the URL
            ' in the HostAppURL app setting.
            If System.Web.HttpContext.Current.Session.Item("Mode") <> "HOST" Then
                Response.Redirect("Default.aspx", True)
            Else
                Dim hostApplication As String = System.Web.Configuration.WebConfigurationManager.AppSettings("HostAppURL").ToString()
                Response.Redirect(hostApplication, True)
            End If
        End If

        ' Reset on every request, postbacks too, so the flag never carries over from an earlier
        ' page.
        Session.Item("ShowOpenUnPrinted") = False

        If Not IsPostBack Then
            ' In HOST mode the page is shown inside another application, so its own logout,
            ' version, password, web-user management, messages and evaluation notices are removed.
            If System.Web.HttpContext.Current.Session.Item("Mode").ToString().ToUpper() = "HOST" Then
                lnkLogOut.Visible = False
                lblVersion.Visible = False
                ' The two tabs are hidden with CSS and still rendered, whereas the controls set to
                ' Visible = False are not rendered at all.
                tab_password.Style.Add("display", "none")
                tab_managewebuser.Style.Add("display", "none")
                lnkMessages.Visible = False
                lblEvalMsg.Visible = False
                pnlEvalAlert.Visible = False
                info.Visible = False
            End If

            ' Order matters: fp_ControlAttributes writes the navigation hrefs first and the
            ' security pass then overwrites the href of each denied tab. Swapping the calls would
            ' replace the security alerts with working links.
            fp_ControlAttributes()
            fp_SetDropDownToolbarSecutity()

            If System.Web.HttpContext.Current.Session.Item("Mode").ToString().ToUpper() <> "HOST" Then

                ' The Messages link is shown to SUPERVISOR in any letter case, or to a user with
                ' employee security whose setting (9, 0, 13) is also true. Because "And" does not
                ' short-circuit, gf_GetSingleSecuritySetting is called even when the employee flag
                ' is false.
                If System.Web.HttpContext.Current.Session.Item("gs_UserID").ToUpper() = "SUPERVISOR" OrElse (Session.Item("MainSecurity_EMPLOYEE") = True And gf_GetSingleSecuritySetting(9, 0, 13)) Then
                    lnkMessages.Visible = True
                Else
                    lnkMessages.Visible = False
                End If

                ' Update notices are checked only when CheckAutomaticUpdates is absent from the
                ' configuration or is "-1"; any other value skips the whole block.
                If System.Configuration.ConfigurationManager.AppSettings.Item("CheckAutomaticUpdates") Is Nothing OrElse System.Configuration.ConfigurationManager.AppSettings("CheckAutomaticUpdates") = "-1" Then

                    Dim ls_ShowPatchUpdateMessage As String = ""
                    Dim ListOfUsers() As String = Nothing

                    ' SHOWPATCHUPDATEMESSAGE holds the user IDs allowed to see update notices;
                    ' with an empty default, an unset value means no list.
                    Dim settingValue As String = gf_GetSettings(CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), "SHOWPATCHUPDATEMESSAGE", "", False, "")
                    ' Any error while getting or showing the updates is ignored, and the page goes
                    ' on with the info panel as it was.
                    Try
                        ' Semicolons are turned into commas so either separator works; for example
                        ' "USER1;USER2" becomes the array {"USER1", "USER2"}. Entries are not
                        ' trimmed, so a space after a separator stays part of that entry.
                        ls_ShowPatchUpdateMessage = Replace(settingValue, ";", ",")
                        ' The raw setting is kept in the session only when it is non-empty; with
                        ' an empty setting ListOfUsers stays Nothing and the Else branch shows the
                        ' updates to every user.
                        If ls_ShowPatchUpdateMessage <> "" Then
                            ListOfUsers = ls_ShowPatchUpdateMessage.Split(",")
                            Session.Item("ls_ShowPatchUpdateMessageTo") = settingValue
                        End If
                        If ListOfUsers IsNot Nothing Then
                            If ListOfUsers.Length > 0 Then
                                ' Array.IndexOf uses exact, case-sensitive string equality, so a
                                ' user must appear in the list with the same letter case;
                                ' SUPERVISOR is matched in any case and always sees the notice.
                                If System.Array.IndexOf(ListOfUsers, Session.Item("gs_UserID").ToString()) <> -1 Or Session.Item("gs_UserID").ToString().ToUpper() = "SUPERVISOR" Then
                                    ' The info panel is shown only when gp_GetUpdates returns some
                                    ' text; an empty result leaves it as it was.
                                    lblMainMessage.Text = gp_GetUpdates(True)
                                    If lblMainMessage.Text <> "" Then
                                        info.Visible = True
                                        lblMainMessage.Visible = True
                                    End If
                                Else
                                    info.Visible = False
                                    lblMainMessage.Visible = False
                                End If
                            End If
                        Else
                            lblMainMessage.Text = gp_GetUpdates(True)
                            If lblMainMessage.Text <> "" Then
                                info.Visible = True
                                lblMainMessage.Visible = True
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                End If

                lblVersion.Text = CStr(Session.Item("ls_Version"))   ' - web version
                ' The handler opens a purchase page in a named pop-up window and returns false so
                ' the link does not post back.
                lnkReadyToBuy.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('http://www.vendor.example/ReadyToBuy.asp','BillQuick','status=1,resizable=1'); Nwnd.focus();return false;")
                ' With Option Strict off, a missing EvalMessage compares equal to "", so the
                ' evaluation panel stays hidden unless a message was stored.
                If Session.Item("EvalMessage") <> "" Then
                    lblEvalMsg.Visible = True
                    pnlEvalAlert.Visible = True
                    lblEvalMsg.Text = CStr(Session.Item("EvalMessage"))
                Else
                    lblEvalMsg.Visible = False
                    pnlEvalAlert.Visible = False
                End If

            End If

            ' The header line always names the logged-in user and adds a "Security OFF" marker
            ' when security is disabled, for example "Acme  - ( Logged User: ADMIN - [ Security
            ' OFF ] ) ".
            If CBool(Session.Item("gb_SecurityOn")) = True Then
                Session.Item("gs_CoNameLoginInfo") = Session.Item("gs_CoName") & "  - ( Logged User: " & Session.Item("gs_UserID").ToString() & " ) "
            Else
                Session.Item("gs_CoNameLoginInfo") = Session.Item("gs_CoName") & "  - ( Logged User: " & Session.Item("gs_UserID").ToString() & " - [ Security OFF ] ) "
            End If

            Me.lblUser.Text = ""
            Me.lblCompany.Text = CStr(Session.Item("gs_CoNameLoginInfo"))

            ' Three cases choose the start page: an explicit pageLink with its tab details, a
            ' short pageName mapped by fp_BuildJavaScript, or neither, which falls back to the
            ' saved last page or Home.
            If Request("pageLink") <> "" Then
                Dim pageLoadScript As String = ""
                Dim pageLoadTabsScript As String = ""

                ' pageLoad gets an empty link here and pageLoadfromTabs gets the real one, so only
                ' the tab call loads the page.
                pageLoadScript = "'',"
                ' Every request value is passed through JavaScriptStringEncode because it lands
                ' inside single-quoted JavaScript strings; a quote or backslash in a title is
                ' escaped rather than ending the literal.
                pageLoadScript &= "'" & System.Web.HttpUtility.JavaScriptStringEncode(Request("currentTabStrip")) & "',"
                pageLoadScript &= "'" & System.Web.HttpUtility.JavaScriptStringEncode(Request("pageTitle")) & "',"
                pageLoadScript &= "'" & System.Web.HttpUtility.JavaScriptStringEncode(Request("currentBtn")) & "'"

                pageLoadTabsScript = "'" & System.Web.HttpUtility.JavaScriptStringEncode(Request("pageLink")) & "',"
                pageLoadTabsScript &= "'" & System.Web.HttpUtility.JavaScriptStringEncode(Request("currentTabStrip")) & "',"
                pageLoadTabsScript &= "'" & System.Web.HttpUtility.JavaScriptStringEncode(Request("pageTitle")) & "',"
                pageLoadTabsScript &= "'" & System.Web.HttpUtility.JavaScriptStringEncode(Request("currentTabButton")) & "'"

                'Model 7 Menu Base Scripts
                Dim strJavaScriptToRun As String = "<script language='Javascript'>pageLoad(" & pageLoadScript & ");pageLoadfromTabs(" & pageLoadTabsScript & ");</script>"
                ' The three branches share the key "SelectTabScript" and only one of them runs, so
                ' one startup script is emitted; it is placed at the end of the form, after the
                ' menu elements it refers to exist.
                Page.ClientScript.RegisterStartupScript(GetType(Object), "SelectTabScript", strJavaScriptToRun)

                ' A page opened through pageLink gets a taller frame (1800) than the other two
                ' cases (550).
                pnliFrame.Height = 1800
                fp_GetPageName()
            ElseIf Request("pageLink") = "" And Request("pageName") <> "" Then
                pnliFrame.Height = 550
                ' The name is mapped to a fixed menu position; an unknown name yields the Home
                ' script.
                Dim JavaScriptPageloadContent As String = fp_BuildJavaScript(Request("pageName"))
                Page.ClientScript.RegisterStartupScript(GetType(Object), "SelectTabScript", JavaScriptPageloadContent)

            ElseIf Request("pageLink") Is Nothing And Request("pageName") Is Nothing Then
                pnliFrame.Height = 550

                Dim JavaScriptContent As String = ""

                'Check If Settings: RememberMyLastVisitedPage is On

                If CBool(gf_GetSettings(CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), Session.Item("gs_UserID").ToString().ToUpper() & "_REMEMBER_MY_LAST_VISITED_PAGE", "0", False, "")) Then
                    ' The saved value is raw JavaScript written at logout from Hidden1; when
                    ' nothing is saved, the default "pageLoad('Home.aspx');" is used. It is
                    ' wrapped in script tags on the next line and run as is.
                    JavaScriptContent = gf_GetSettings(CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), Session.Item("gs_UserID").ToString().ToUpper() & "_MY_LAST_VISITED_PAGE", "pageLoad('Home.aspx');", False, "")
                    JavaScriptContent = "<script language='Javascript'>" & JavaScriptContent & "</script>"
                Else
                    ' The per-user key "<USERID>_REMEMBER_MY_LAST_VISITED_PAGE" defaults to "0",
                    ' which CBool reads as False, so users who never set it start on Home.
                    JavaScriptContent = "<script language='Javascript'>pageLoad('Home.aspx');</script>"
                End If

                Page.ClientScript.RegisterStartupScript(GetType(Object), "SelectTabScript", JavaScriptContent)
            End If
        End If

        ' Runs on postbacks as well, so the unread count shown on the Messages link is refreshed
        ' on every request.
        fp_CheckForMessages()

    End Sub

    ''' <summary>
    ''' Counts the current user's unread messages and, when there are any, shows the count on the
    ''' Messages link and makes it open the message list inside the frame.
    ''' </summary>
    Sub fp_CheckForMessages()

        Dim SqlStr As String
        Dim result As String

        ' Single quotes in the user ID are doubled so the ID stays one SQL string literal; for
        ' example AB'C becomes 'AB''C'. Only messages with MessageReaded = 0 and DeleteStatus
        ' other than 2 are counted.
        SqlStr = "SELECT COUNT(*) FROM MessageTable WHERE (MessageTo='" & Replace(CStr(Session.Item("gs_UserID")), "'", "''") & "') AND (MessageReaded=0) AND DeleteStatus <> 2;"
        result = gf_ExecuteQueryScalar(SqlStr, CType(Session.Item("cnGlobal"), OleDb.OleDbConnection))

        ' An empty scalar result is treated as zero so CDec below does not fail on "".
        If result = "" Then result = "0"

        ' With no unread messages the link keeps whatever text and click handler the markup gave
        ' it.
        If CDec(result) > 0 Then
            ' For example, a count of 3 sets the text to "Messages (3)"; returning false from the
            ' client handler stops the link from posting back.
            lnkMessages.Text = "Messages (" & result & ")"
            lnkMessages.OnClientClick = "pageLoad('Message/MessageList.aspx');return false;"
        End If

    End Sub

    ''' <summary>
    ''' Turns a short page name into the startup script that opens that page and highlights its
    ''' place in the menu. The name is matched case-insensitively, and any unknown name falls back
    ''' to the Home dashboard.
    ''' </summary>
    Private Function fp_BuildJavaScript(ByVal pPageName As String) As String
        Dim pPageLink As String = ""
        Dim pTabstrip As String = ""
        Dim pPageTitle As String = ""
        Dim pBtn As String = ""
        Dim pBtnTabStrips As String = ""
        Dim pAutoSetClick As Boolean = False
        Dim pageLoadScript As String = ""
        Dim pageLoadTabsScript As String = ""
        Dim JavaScriptContent As String = ""

        ' Each case sets five values: the page URL, the tab strip ID, the title, the top-level
        ' button ID and the tab button ID. pAutoSetClick marks the pages that need only the
        ' pageLoad call.
        Select Case pPageName.ToLower()
            Case "simpletimecard"
                pPageLink = "TimeExpense/SimpleTE.aspx"
                pTabstrip = "ts_time"
                pPageTitle = "Simple Time Card"
                pBtn = "btntime"
                pBtnTabStrips = "tab_simpletc"
                pAutoSetClick = True
            Case "simpleexpenselog"
                pPageLink = "TimeExpense/SimpleEL.aspx"
                pTabstrip = "ts_time"
                pPageTitle = "Simple Expense Log"
                pBtn = "btntime"
                pBtnTabStrips = "tab_simpleel"
            Case "sheetview"
                pPageLink = "TimeExpense/TC1_AJAX.aspx"
                pTabstrip = "ts_time"
                pPageTitle = "Sheet View"
                pBtn = "btntime"
                pBtnTabStrips = "tab_sheetview"
            Case "expenselog"
                pPageLink = "TimeExpense/EL1.aspx"
                pTabstrip = "ts_time"
                pPageTitle = "Expense Log"
                pBtn = "btntime"
                pBtnTabStrips = "tab_expenselog"
            Case "timer"
                pPageLink = "TimeExpense/WbfrmTimer.aspx"
                pTabstrip = "ts_time"
                pPageTitle = "Timer"
                pBtn = "btntime"
                pBtnTabStrips = "tab_timer"
            Case "allreports"
                pPageLink = "ReportCenter/MoreReports.aspx"
                pTabstrip = "ts_report"
                pPageTitle = "Report Center"
                pBtn = "btnreport"
                pBtnTabStrips = "tab_rptaging"
                pAutoSetClick = True
            Case "userpreferences"
                pPageLink = "ApplicationSettings/UserPreference.aspx"
                pTabstrip = "ts_setting"
                pPageTitle = "Preferences"
                pBtn = "btnsetting"
                pBtnTabStrips = "tab_userpreference"
                pAutoSetClick = True
            Case "message"
                pPageLink = "Message/MessageList.aspx"
                pTabstrip = "ts_home"
                pPageTitle = "Messages"
                pBtn = "btnhome"
                pBtnTabStrips = "tab_message"
            Case "client"
                pPageLink = "Client/Client.aspx"
                pTabstrip = "ts_list"
                pPageTitle = "Client"
                pBtn = "btnlist"
                pBtnTabStrips = "tab_client"
            Case "project"
                pPageLink = "Project/Project.aspx"
                pTabstrip = "ts_list"
                pPageTitle = "Project"
                pBtn = "btnlist"
                pBtnTabStrips = "tab_project"
            Case "employee"
                pPageLink = "Employee/Employee.aspx"
                pTabstrip = "ts_list"
                pPageTitle = "Employee"
                pBtn = "btnlist"
                pBtnTabStrips = "tab_employee"
                pAutoSetClick = True
            Case "activity"
                pPageLink = "Activity/ActivityCodes.aspx"
                pTabstrip = "ts_list"
                pPageTitle = "Activity Codes"
                pBtn = "btnlist"
                pBtnTabStrips = "tab_activity"
            Case "expensecode"
                pPageLink = "ExpenseCode/Expensecode.aspx"
                pTabstrip = "ts_list"
                pPageTitle = "Expense Codes"
                pBtn = "btnlist"
                pBtnTabStrips = "tab_expense"
            Case "billingreview"
                pPageLink = "Billing/BR.aspx"
                pTabstrip = "ts_billing"
                pPageTitle = "Billing Review"
                pBtn = "btnbilling"
                pBtnTabStrips = "tab_billingreview"
            Case "invoicereview"
                pPageLink = "Billing/InvReview.aspx"
                pTabstrip = "ts_billing"
                pPageTitle = "Invoice Review"
                pBtn = "btnbilling"
                pBtnTabStrips = "tab_invoicereview"
            Case "retainerhistory"
                pPageLink = "Billing/RetainerHistory.aspx"
                pTabstrip = "ts_billing"
                pPageTitle = "Retainer History"
                pBtn = "btnbilling"
                pBtnTabStrips = "tab_retainerhistory"
            Case "manualinvoice"
                pPageLink = "Billing/ManualInvoice.aspx"
                pTabstrip = "ts_billing"
                pPageTitle = "Manual Invoice"
                pBtn = "btnbilling"
                pBtnTabStrips = "tab_manualinvoice"
            Case "payment"
                pPageLink = "Payments/Payment.aspx"
                pTabstrip = "ts_billing"
                pPageTitle = "Payments"
                pBtn = "btnbilling"
                pBtnTabStrips = "tab_payment"
            Case "billingschedule"
                pPageLink = "Billing/BillingSchedule.aspx"
                pTabstrip = "ts_billing"
                pPageTitle = "Billing Schedule"
                pBtn = "btnbilling"
                pBtnTabStrips = "tab_billingschedule"
            Case "ptorequest"
                pPageLink = "PTO/PTORequest.aspx"
                pTabstrip = "ts_time"
                pPageTitle = "PTO Request"
                pBtn = "btntime"
                pBtnTabStrips = "tab_ptorequest"
            Case "purchaseorder"
                pPageLink = "PurchaseOrder/PurchaseOrder.aspx"
                pTabstrip = "ts_accounting"
                ' The title of this page and of the company page below comes from the customized
                ' label in the session instead of a fixed caption.
                pPageTitle = CStr(Session.Item("PurchaseOrder_CustomLabel"))
                pBtn = "btnaccounting"
                pBtnTabStrips = "tab_purchaseorder"
            Case "company"
                pPageLink = "Company/frmComp.aspx"
                pTabstrip = "ts_setting"
                pPageTitle = CStr(Session.Item("CompanyCustomLabel"))
                pBtn = "btnsetting"
                pBtnTabStrips = "tab_company"
            Case Else
                pPageLink = "home.aspx"
                pTabstrip = "ts_home"
                pPageTitle = "Home"
                pBtn = "btnhome"
                pBtnTabStrips = "tab_dashboard"
                pAutoSetClick = True
        End Select


        ' For example, "client" produces
        ' pageLoad('Client/Client.aspx','ts_list','Client','btnlist').
        pageLoadScript = "'" & pPageLink & "',"
        pageLoadScript &= "'" & pTabstrip & "',"
        pageLoadScript &= "'" & pPageTitle & "',"
        pageLoadScript &= "'" & pBtn & "'"

        ' The tab call gets null for the link and the tab button ID; for "client" it is
        ' pageLoadfromTabs(null,'ts_list','Client','tab_client').
        pageLoadTabsScript = "null,"
        pageLoadTabsScript &= "'" & pTabstrip & "',"
        pageLoadTabsScript &= "'" & pPageTitle & "',"
        pageLoadTabsScript &= "'" & pBtnTabStrips & "'"

        'Model 7 Menu Base Scripts

        If pAutoSetClick = True Then
            ' Pages flagged with pAutoSetClick (simple time card, report center, preferences,
            ' employee and home) get only the pageLoad call.
            JavaScriptContent = "<script language='Javascript'>pageLoad(" & pageLoadScript & ");</script>"
        Else
            JavaScriptContent = "<script language='Javascript'>pageLoad(" & pageLoadScript & ");pageLoadfromTabs(" & pageLoadTabsScript & ");</script>"
        End If

        fp_BuildJavaScript = JavaScriptContent
    End Function

    ''' <summary>
    ''' Gives each top-level button and tab a javascript href that opens its page in the frame.
    ''' Titles come from the session's custom labels, so captions follow the labels the company has
    ''' renamed, and a missing label becomes an empty string.
    ''' </summary>
    Private Sub fp_ControlAttributes()

        tab_expenselog.Attributes.Add("href", "javascript:pageLoadfromTabs('TimeExpense/EL1.aspx','ts_time','" & Session.Item("ELCustomLabel") & "','tab_expenselog')")

        ' The Lists button opens the employee page by default, in the same way the Management
        ' button below opens the budget page.
        btnlist.Attributes.Add("href", "javascript:pageLoad('Employee/Employee.aspx','ts_list','" & Session.Item("gs_Employee_CusLabels_0") & "','btnlist')")
        tab_employee.Attributes.Add("href", "javascript:pageLoadfromTabs('Employee/Employee.aspx','ts_list','" & Session.Item("gs_Employee_CusLabels_0") & "','tab_employee')")

        tab_client.Attributes.Add("href", "javascript:pageLoadfromTabs('Client/Client.aspx','ts_list','" & Session.Item("Client_CustomLabel") & "','tab_client')")
        tab_vendor.Attributes.Add("href", "javascript:pageLoadfromTabs('Vendor/Vendor.aspx','ts_list','" & Session.Item("VNDRCustonLabel") & "','tab_vendor')")
        tab_clientcontact.Attributes.Add("href", "javascript:pageLoadfromTabs('Client/ClientContact.aspx','ts_list','" & Session.Item("ClientCon_CustomLabel") & "','tab_clientcontact')")
        tab_project.Attributes.Add("href", "javascript:pageLoadfromTabs('Project/Project.aspx','ts_list','" & Session.Item("gs_Project_CusLabels_0") & "','tab_project')")
        tab_activity.Attributes.Add("href", "javascript:pageLoadfromTabs('Activity/ActivityCodes.aspx','ts_list','" & Session.Item("Activity_CustomLabel") & "','tab_activity')")
        tab_expense.Attributes.Add("href", "javascript:pageLoadfromTabs('ExpenseCode/Expensecode.aspx','ts_list','" & Session.Item("EC_CustomLabel") & "','tab_expense')")

        btnmanagement.Attributes.Add("href", "javascript:pageLoad('Budget/Budget.aspx','ts_management','" & Session.Item("Budget_CustomLabel") & "','btnmanagement')")
        tab_budget.Attributes.Add("href", "javascript:pageLoadfromTabs('Budget/Budget.aspx','ts_management','" & Session.Item("Budget_CustomLabel") & "','tab_budget')")
        tab_estimate.Attributes.Add("href", "javascript:pageLoadfromTabs('Estimate/Estimate.aspx','ts_management','" & Session.Item("Estimate_CustomLabel") & "','tab_estimate')")
        ' The project control and employee control tabs open the same page and differ only in the
        ' pSViewBY query value (pPC or pEC).
        tab_projectcontrol.Attributes.Add("href", "javascript:pageLoadfromTabs('Project/ProjectControl.aspx?pSViewBY=pPC','ts_management','" & Session.Item("gs_Project_CusLabels_0") & " Control','tab_projectcontrol')")
        tab_employeecontrol.Attributes.Add("href", "javascript:pageLoadfromTabs('Project/ProjectControl.aspx?pSViewBY=pEC','ts_management','" & Session.Item("gs_Employee_CusLabels_0") & " Control','tab_employeecontrol')")
        tab_projectjournal.Attributes.Add("href", "javascript:pageLoadfromTabs('Project/ProjectJournal.aspx','ts_management','" & Session.Item("gs_Project_CusLabels_0") & " Journal','tab_projectjournal')")
        tab_vendorbill.Attributes.Add("href", "javascript:pageLoadfromTabs('VendorBills/frmVendorBills.aspx','ts_accounting','" & Session.Item("VNDRCustonLabel") & " Bills','tab_vendorbill')")
        tab_purchaseorder.Attributes.Add("href", "javascript:pageLoadfromTabs('PurchaseOrder/PurchaseOrder.aspx','ts_accounting','" & Session.Item("PurchaseOrder_CustomLabel") & "','tab_purchaseorder')")
        tab_receiveitem.Attributes.Add("href", "javascript:pageLoadfromTabs('PurchaseOrder/ShowReceiveItems.aspx','ts_accounting','" & Session.Item("PurchaseOrder_CustomLabel") & " List','tab_receiveitem')")

        tab_company.Attributes.Add("href", "javascript:pageLoadfromTabs('Company/frmComp.aspx','ts_setting','" & Session.Item("CompanyCustomLabel") & "','tab_company')")

    End Sub

    Private Sub fp_GetPageName(Optional ByVal pFlagedPageName As String = "nothing")
        Dim pPageName As String = ""

        If pFlagedPageName = "nothing" Then
            pPageName = Request("pageName")
        Else
            pPageName = CStr(IIf(pFlagedPageName = "", "Home", pFlagedPageName))
        End If
    End Sub

    ''' <summary>
    ''' Ends the user's session. The steps run in sequence and the session is cleared last, because
    ''' each earlier step reads from it.
    ''' </summary>
    Private Sub fp_LogoutWebi()
        ' On Error Resume Next lets each step fail on its own, so a failed log write, reset, close
        ' or folder delete does not stop the final redirect.
        On Error Resume Next
        gf_UserLog(Session.Item("gs_UserID"), "LOGOFF")
        ' The shared connection is closed only when it exists and is open.
        Dim CNn As Oledb.OleDbConnection = CType(Session.Item("cnGlobal"), OleDb.OleDbConnection)

        ' The reset runs only when an earlier page set ResetTEEL, and the flag is cleared once it
        ' has run.
        If Session.Item("ResetTEEL") = True Then
            gp_ResetTEEL(False)
            Session.Item("ResetTEEL") = False
        End If

        If Not CNn Is Nothing Then
            If CNn.State = ConnectionState.Open Then
                CNn.Close()
            End If
        End If

        ' The session's export folder and everything in it is removed recursively, but only if it
        ' exists.
        If System.IO.Directory.Exists(CStr(Session.Item("ExportFolder"))) Then
            System.IO.Directory.Delete(CStr(Session.Item("ExportFolder")), True)
        End If

        mdlGProc.WriteToEventLogFile(Session.Item("gs_UserID").ToString(), "Login", "Logged Out", Trim(Session.Item("gs_CoName") & "") & " -- " & Request.PhysicalApplicationPath & " (" & Session.Item("gs_UserID").ToString() & ")")

        ' Clear empties the items at once and Abandon ends the session after this request, so the
        ' login check in Page_Load fails on the next visit.
        Session.Clear()
        Session.Abandon()
        Me.MaintainScrollPositionOnPostBack = False
        Response.Redirect("Default.aspx", True)
    End Sub

    ''' <summary>
    ''' The return URL starts with "../" because frmlicense.aspx sits in the Company folder, one
    ''' level below this page.
    ''' </summary>
    Protected Sub lnkLicense_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkLicense.Click
        Session.Item("ReturnURL") = "../wbFrmMain.aspx"
        Response.Redirect("Company/frmlicense.aspx", True)
    End Sub

    ''' <summary>
    ''' Replaces the href of each menu tab the user may not open with a showSecurityAlert call that
    ''' names the feature. pBoolean records whether any feature in the current module is allowed,
    ''' and when none is, the module's top button gets the alert too.
    ''' </summary>
    Private Sub fp_SetDropDownToolbarSecutity()
        Dim pBoolean As Boolean

        ' Checks apply only when security is on and the user is not SUPERVISOR in any letter case.
        ' With Option Strict off, a missing MainSecurity flag compares equal to False, so a flag
        ' that was never set counts as denied.
        If System.Web.HttpContext.Current.Session.Item("gb_SecurityOn") = True And System.Web.HttpContext.Current.Session.Item("gs_UserID").ToUpper() <> "SUPERVISOR" Then
            'Time Module
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_TC") = False Then
                ' pBoolean starts as False, the default for a Boolean, so the Time button is
                ' blocked only if every check in this group fails.
                tab_simpletc.HRef = "javascript:showSecurityAlert('Simple Time Card')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_EL") = False Then
                tab_simpleel.HRef = "javascript:showSecurityAlert('Simple Expense Log')"
            Else
                pBoolean = True
            End If

            If System.Web.HttpContext.Current.Session.Item("MainSecurity_TC") = False Then
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_TIMER") = False Then
                tab_timer.HRef = "javascript:showSecurityAlert('Timer')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_TC") = False Then
                tab_sheetview.HRef = "javascript:showSecurityAlert('Sheet View')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_EL") = False Then
                tab_expenselog.HRef = "javascript:showSecurityAlert('" & Session.Item("ELCustomLabel") & "')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_Reviewer") = False Then
                tab_reviewer.HRef = "javascript:showSecurityAlert('Reviewer')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_PTO") = False Then
                tab_ptorequest.HRef = "javascript:showSecurityAlert('PTO Request')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_PTO") = False Then
                tab_ptoreview.HRef = "javascript:showSecurityAlert('PTO Review')"
            Else
                pBoolean = True
            End If

            If pBoolean = False Then
                btntime.HRef = "Javascript:showSecurityAlert('Time')"
            End If

            'List Module
            pBoolean = False
            ' pBoolean is reset before each module so that allowed features in one module do not
            ' unlock another module's button.
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_EMPLOYEE") = False Then
                tab_employee.HRef = "javascript:showSecurityAlert('" & Session.Item("gs_Employee_CusLabels_0") & "')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_Vendor") = False Then
                tab_vendor.HRef = "javascript:showSecurityAlert('" & Session.Item("VNDRCustonLabel") & "')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_AC") = False Then
                tab_activity.HRef = "javascript:showSecurityAlert('" & Session.Item("Activity_CustomLabel") & "')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_EC") = False Then
                tab_expense.HRef = "javascript:showSecurityAlert('" & Session.Item("EC_CustomLabel") & "')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_CLIENT") = False Then
                tab_client.HRef = "javascript:showSecurityAlert('" & Session.Item("Client_CustomLabel") & "')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_CLIENT") = False Then
                tab_clientcontact.HRef = "javascript:showSecurityAlert('" & Session.Item("Client_CustomLabel") & " Contact')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_PROJECT") = False Then
                tab_project.HRef = "javascript:showSecurityAlert('" & Session.Item("gs_Project_CusLabels_0") & "')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_Terms") = False Then
                tab_term.HRef = "javascript:showSecurityAlert('Terms')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_Message") = False Then
                tab_message.HRef = "javascript:showSecurityAlert('Message')"
            Else
                pBoolean = True
            End If
            If pBoolean = False Then
                btnlist.HRef = "Javascript:showSecurityAlert('Lists')"
            End If

            'Billing Module
            pBoolean = False
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_BR") = False Then
                tab_billingreview.HRef = "javascript:showSecurityAlert('Billing Review')"
            Else
                pBoolean = True
            End If

            If System.Web.HttpContext.Current.Session.Item("MainSecurity_IR") = False Then
                tab_invoicereview.HRef = "javascript:showSecurityAlert('Invoice Review')"
            Else
                pBoolean = True
            End If


            If System.Web.HttpContext.Current.Session.Item("MainSecurity_MI") = False Then
                tab_manualinvoice.HRef = "javascript:showSecurityAlert('Manual Review')"
            Else
                pBoolean = True
            End If

            If System.Web.HttpContext.Current.Session.Item("MainSecurity_BillingSchedule") = False Then
                tab_billingschedule.HRef = "javascript:showSecurityAlert('Billing Schedule')"
            Else
                pBoolean = True
            End If

            If System.Web.HttpContext.Current.Session.Item("MainSecurity_PAYMENT") = False Then
                tab_payment.HRef = "javascript:showSecurityAlert('Payment')"
            Else
                pBoolean = True
            End If

            If pBoolean = False Then
                btnbilling.HRef = "Javascript:showSecurityAlert('Billing')"
            End If

            'Management Module
            pBoolean = False
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_PROJECTCONTROL") = False Then
                tab_projectcontrol.HRef = "javascript:showSecurityAlert('" & Session.Item("gs_Project_CusLabels_0") & " Control')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_PROJECTJOURNAL") = False Then
                tab_projectjournal.HRef = "javascript:showSecurityAlert('" & Session.Item("gs_Project_CusLabels_0") & " Journal')"
            Else
                pBoolean = True
            End If
            ' The same project flag checked for the Lists module also counts here, so one allowed
            ' project feature unlocks both the Lists and the Management buttons.
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_PROJECT") = False Then
                tab_project.HRef = "javascript:showSecurityAlert('" & Session.Item("gs_Project_CusLabels_0") & "')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_SFS") = False Then
                tab_sfs.HRef = "javascript:showSecurityAlert('Service Fee')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_EFS") = False Then
                tab_efs.HRef = "javascript:showSecurityAlert('Expense Fee')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_BUDGET") = False Then
                tab_budget.HRef = "javascript:showSecurityAlert('" & Session.Item("Budget_CustomLabel") & "')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_ESTIMATE") = False Then
                tab_estimate.HRef = "javascript:showSecurityAlert('" & Session.Item("Estimate_CustomLabel") & "')"
            Else
                pBoolean = True
            End If

            If pBoolean = False Then
                btnmanagement.HRef = "Javascript:showSecurityAlert('Management')"
            End If

            'Accounting Module
            pBoolean = False
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_CHARTOFACCOUNTS") = False Then
                tab_chartofaccount.HRef = "javascript:showSecurityAlert('Chart of Accounts')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_PurchaseOrder") = False Then
                tab_purchaseorder.HRef = "javascript:showSecurityAlert('" & Session.Item("PurchaseOrder_CustomLabel") & "')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_ReceiveItems") = False Then
                tab_receiveitem.HRef = "javascript:showSecurityAlert('Receive Items')"
            Else
                pBoolean = True
            End If

            If System.Web.HttpContext.Current.Session.Item("MainSecurity_VendorBill") = False Then
                tab_vendorbill.HRef = "javascript:showSecurityAlert('" & Session.Item("VNDRCustonLabel") & " Bills')"
            Else
                pBoolean = True
            End If

            If pBoolean = False Then
                btnaccounting.HRef = "Javascript:showSecurityAlert('Accounting')"
            End If

            'Report Module
            pBoolean = False
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_MOREREPORTS") = False Then
                tab_rptaging.HRef = "javascript:showSecurityAlert('Reports')"
            Else
                pBoolean = True
            End If

            If pBoolean = False Then
                btnreport.HRef = "Javascript:showSecurityAlert('Reports')"
            End If

            'Setting Module
            pBoolean = False
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_SYS_SETTINGS") = False Then
                tab_globalsetting.HRef = "javascript:showSecurityAlert('Global Settings')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_USER_SETTINGS") = False Then
                tab_userpreference.HRef = "javascript:showSecurityAlert('User Preferences')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_SECURITY") = False Then
                tab_security.HRef = "javascript:showSecurityAlert('Security')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_CL") = False Then
                tab_customlabel.HRef = "javascript:showSecurityAlert('Custom Labels')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_COMPANY") = False Then
                tab_company.HRef = "javascript:showSecurityAlert('Company')"
            Else
                pBoolean = True
            End If
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_LOGVIEWER") = False Then
                tab_logviewer.HRef = "javascript:showSecurityAlert('Log Viewer')"
            Else
                pBoolean = True
            End If
            ' Manage Web Users has no security flag; every user who reaches this block gets the
            ' alert, and the tab does not count toward the Settings button.
            If Session.Item("gs_UserID") <> "SUPERVISOR" Then
                tab_managewebuser.HRef = "javascript:showSecurityAlert('Manage Web Users')"
            End If

            If pBoolean = False Then
                btnsetting.HRef = "Javascript:showSecurityAlert('Settings')"
            End If

            'Find
            pBoolean = False
            If System.Web.HttpContext.Current.Session.Item("MainSecurity_Find") = False Then
                tab_find.HRef = "javascript:showSecurityAlert('Find')"
            Else
                pBoolean = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds a report in preview mode through mdlReports.gp_PrintReportNET and either alerts the
    ''' message it returns or opens the report viewer in a pop-up window.
    ''' </summary>
    Sub fp_OpenReport(ByVal ReportName As String, Optional ByVal pFilterString As String = "")
        Dim lsFilter As String = ""
        Dim ReportCriteria As Boolean = True
        ' ReportName is taken relative to the site's Reports folder and may contain a subfolder.
        Dim lsReportPath As String = Server.MapPath("Reports\" & ReportName)

        If pFilterString <> "" Then
            lsFilter = pFilterString
        End If

        ' The window name is the file name between the last backslash and the first period; for
        ' "Billing\Invoice (Summary).rpt" the start is 8 and the length 25 - 7 - 1 = 17, giving
        ' "Invoice (Summary)", which the next lines reduce to "InvoiceSummary". The name must
        ' contain a period after its last backslash, otherwise the length is negative and
        ' Substring throws.
        Dim lsReportCriteria As String = ReportName.Substring(ReportName.LastIndexOf("\") + 1, ReportName.IndexOf(".") - ReportName.LastIndexOf("\") - 1)
        lsReportCriteria = lsReportCriteria.Replace(" ", "")
        lsReportCriteria = lsReportCriteria.Replace("(", "")
        lsReportCriteria = lsReportCriteria.Replace(")", "")

        Dim laSortFieldName(), laSortDesc() As String
        Dim lsReportURL As String = "ReportCenter/Report_View.aspx"
        ReDim laSortFieldName(0)
        ReDim laSortDesc(0)
        Dim lsReportName As String
        ' An empty return means the report was prepared; any other text is a message for the user.
        lsReportName = mdlReports.gp_PrintReportNET("PV", lsReportPath, lsFilter, 0, laSortFieldName, laSortDesc, "", ReportCriteria, "", False, Nothing, "", False, False, "", Nothing, "", "")
        ' Only one of the two script blocks is registered, so a report either shows its message or
        ' opens a viewer window, never both.
        If lsReportName <> "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(wbFrmMain), "Alert Message", "<script language=Javascript> alert('" & lsReportName & "' ); </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(wbFrmMain), "MyWin", "<script language=Javascript> var RptWnd=window.open('" & lsReportURL & "','" & lsReportCriteria & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")
        End If
    End Sub

    ''' <summary>
    ''' Saves the user's last page when that user has the remember setting on, then runs the shared
    ''' logout steps.
    ''' </summary>
    Protected Sub lnkLogOut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkLogOut.Click
        ' The value posted in Hidden1 is stored as the user's last visited page; Page_Load reads
        ' it back and runs it as the start script at the next login.
        If CBool(gf_GetSettings(CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), Session.Item("gs_UserID").ToString().ToUpper() & "_REMEMBER_MY_LAST_VISITED_PAGE", "0", False, "")) Then
            gf_WriteSettings(CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), Session.Item("gs_UserID").ToString().ToUpper() & "_MY_LAST_VISITED_PAGE", Me.Hidden1.Value, False, "")
        End If

        ' fp_LogoutWebi ends with a redirect that stops the response, so nothing may be placed
        ' after this call.
        fp_LogoutWebi()

    End Sub

End Class
