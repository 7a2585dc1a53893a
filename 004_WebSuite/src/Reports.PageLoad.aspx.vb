Imports System.Web.UI
Imports System.IO
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Drawing.Printing
Imports System
Imports System.Drawing.Color


Partial Class Reports
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not (Session("ID") = Session.SessionID) Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        con = Session("cnGlobal")
        If Page.IsPostBack = True And Session("FromNavigator") = True Then
            Select Case Session("CurrentModule") 'This contains the current form ID.  If NO form ID, we don't need to do anything.
                Case "Aging_ReportItems"
                    Aging_ReportItems()
                    Session("FromNavigator") = False
                Case "Activity_ReportItems"
                    Activity_ReportItems()
                    Session("FromNavigator") = False
                Case "expense_ReportItems"
                    expense_ReportItems()
                    Session("FromNavigator") = False
                Case "billing_ReportItems"
                    billing_ReportItems()
                    Session("FromNavigator") = False
                Case "client_ReportItems"
                    client_ReportItems()
                    Session("FromNavigator") = False
                Case "company_ReportItems"
                    company_ReportItems()
                    Session("FromNavigator") = False
                Case "employee_ReportItems"
                    employee_ReportItems()
                    Session("FromNavigator") = False
                Case "project_ReportItems"
                    project_ReportItems()
                    Session("FromNavigator") = False
                Case "payment_ReportItems"
                    payment_ReportItems()
                    Session("FromNavigator") = False
                Case "Analysis_ReportItems"
                    fp_AnalysisReportItems()
                    Session("FromNavigator") = False
            End Select
        End If


        If Not IsPostBack Then

            LinkButtonActivity.Text = Session("Activity_CustomLabel") + " Reports"
            LinkButtonExpense.Text = Session("EC_CustomLabel") + " Reports"
            LinkButtonEmp.Text = Session("gs_Employee_CusLabels_0") & " Reports"
            LinkButtonClient.Text = Session("Client_CustomLabel") & " Reports"
            LinkButtonProject.Text = Session("gs_Project_CusLabels_0") & " Reports"


            'Date Javascript
            lnkFromToday.Attributes.Add("href", "javascript:ChangeDate('dd1','today')")
            lnkFromNextDay.Attributes.Add("href", "javascript:ChangeDate('dd1','next')")
            lnkFromPrevDay.Attributes.Add("href", "javascript:ChangeDate('dd1','previous')")
            lnkToToday.Attributes.Add("href", "javascript:ChangeDate('dd2','today')")
            lnkToNextDay.Attributes.Add("href", "javascript:ChangeDate('dd2','next')")
            lnkToPrevDay.Attributes.Add("href", "javascript:ChangeDate('dd2','previous')")
            'Date Javacript -  this are the new dates in the company reports
            lnkFromPrevDay1.Attributes.Add("href", "javascript:ChangeDate('dd3','previous')")
            lnkFromToday1.Attributes.Add("href", "javascript:ChangeDate('dd3','today')")
            lnkFromNextDay1.Attributes.Add("href", "javascript:ChangeDate('dd3','next')")
            lnkToToday1.Attributes.Add("href", "javascript:ChangeDate('dd4','today')")
            lnkToNextDay1.Attributes.Add("href", "javascript:ChangeDate('dd4','next')")
            lnkToPrevDay1.Attributes.Add("href", "javascript:ChangeDate('dd4','previous')")

            'Fill Date Fields
            ddFromDay.Attributes.Add("onchange", "javascript:FillDate('Date1a','From','1')")
            ddFromMonth.Attributes.Add("onchange", "javascript:FillDate('Date1a','From','1')")
            ddFromYear.Attributes.Add("onchange", "javascript:FillDate('Date1a','From','1')")
            ddToDay.Attributes.Add("onchange", "javascript:FillDate('Date1b','To','1')")
            ddToMonth.Attributes.Add("onchange", "javascript:FillDate('Date1b','To','1')")
            ddToYear.Attributes.Add("onchange", "javascript:FillDate('Date1b','To','1')")
            ddFromDay1.Attributes.Add("onchange", "javascript:FillDate('Date2a','From','2')")
            ddFromMonth1.Attributes.Add("onchange", "javascript:FillDate('Date2a','From','2')")
            ddFromYear1.Attributes.Add("onchange", "javascript:FillDate('Date2a','From','2')")
            ddToDay1.Attributes.Add("onchange", "javascript:FillDate('Date2b','To','2')")
            ddToMonth1.Attributes.Add("onchange", "javascript:FillDate('Date2b','To','2')")
            ddToYear1.Attributes.Add("onchange", "javascript:FillDate('Date2b','To','2')")

            'Control Enable/Disable

            optother1b.Attributes.Add("onclick", "JavaScript:Enable('txt1a','txt1b','LabelTo1','cboother1a','cboother1b','optOther1a','lnkList1a','lnkList1b')")
            optOther1a.Attributes.Add("onclick", "JavaScript:Disable('txt1a','txt1b','0','cboother1a','cboother1b','optOther1a')")
            optother2b.Attributes.Add("onclick", "JavaScript:Enable('txt2a','txt2b','LabelTo2','cboother2a','cboother2b','optOther2a','lnkList2a','lnkList2b')")
            optOther2a.Attributes.Add("onclick", "JavaScript:Disable('txt2a','txt2b','0','cboother2a','cboother2b','optOther2a')")
            optother3b.Attributes.Add("onclick", "JavaScript:Enable('txt3a','txt3b','LabelTo3','cboother3a','cboother3b','optOther3a','lnkList3a','lnkList3b')")
            optOther3a.Attributes.Add("onclick", "JavaScript:Disable('txt3a','txt3b','0','cboother3a','cboother3b','optOther3a')")
            optdate1b.Attributes.Add("onclick", "JavaScript:EnableDates('Date1a','Date1b','1')")
            optDate1a.Attributes.Add("onclick", "JavaScript:Disable('Date1a','Date1b','1','O','O')")
            optdate2b.Attributes.Add("onclick", "JavaScript:EnableDates('Date2a','Date2b','2')")
            optDate2a.Attributes.Add("onclick", "JavaScript:Disable('Date2a','Date2b','2','O','O')")

            'Type Ahead functions
            txt1a.Attributes.Add("onkeyup", "javascript:GetItemsRpts(this,'optOther1a',event)")
            txt1a.Attributes.Add("autocomplete", "off")
            txt1a.Attributes.Add("onblur", "javascript:hideListboxRpts('lstMatch','txt1a')")
            txt1b.Attributes.Add("onkeyup", "javascript:GetItemsRpts(this,'optOther1a',event)")
            txt1b.Attributes.Add("autocomplete", "off")
            txt1b.Attributes.Add("onblur", "javascript:hideListboxRpts('lstMatch','txt1b')")

            txt2a.Attributes.Add("onkeyup", "javascript:GetItemsRpts(this,'optOther2a',event)")
            txt2a.Attributes.Add("autocomplete", "off")
            txt2a.Attributes.Add("onblur", "javascript:hideListboxRpts('lstMatch','txt2a')")
            txt2b.Attributes.Add("onkeyup", "javascript:GetItemsRpts(this,'optOther2a',event)")
            txt2b.Attributes.Add("autocomplete", "off")
            txt2b.Attributes.Add("onblur", "javascript:hideListboxRpts('lstMatch','txt2b')")

            txt3a.Attributes.Add("onkeyup", "javascript:GetItemsRpts(this,'optOther3a',event)")
            txt3a.Attributes.Add("autocomplete", "off")
            txt3a.Attributes.Add("onblur", "javascript:hideListboxRpts('lstMatch','txt3a')")
            txt3b.Attributes.Add("onkeyup", "javascript:GetItemsRpts(this,'optOther3a',event)")
            txt3b.Attributes.Add("autocomplete", "off")
            txt3b.Attributes.Add("onblur", "javascript:hideListboxRpts('lstMatch','txt3b')")

            lnkList1a.Attributes.Add("href", "javascript:SetList('txt1a','optOther1a')")
            lnkList1b.Attributes.Add("href", "javascript:SetList('txt1b','optOther1a')")
            lnkList2a.Attributes.Add("href", "javascript:SetList('txt2a','optOther2a')")
            lnkList2b.Attributes.Add("href", "javascript:SetList('txt2b','optOther2a')")
            lnkList3a.Attributes.Add("href", "javascript:SetList('txt3a','optOther3a')")
            lnkList3b.Attributes.Add("href", "javascript:SetList('txt3b','optOther3a')")

            Date1a.Attributes.Add("onclick", "javascript:MakeReadOnly('ddFromMonth')")
            Date1a.Attributes.Add("onfocus", "javascript:MakeReadOnly('ddFromMonth')")
            Date1b.Attributes.Add("onclick", "javascript:MakeReadOnly('ddToMonth')")
            Date1b.Attributes.Add("onfocus", "javascript:MakeReadOnly('ddToMonth')")
            Date2a.Attributes.Add("onclick", "javascript:MakeReadOnly('ddFromMonth1')")
            Date2a.Attributes.Add("onfocus", "javascript:MakeReadOnly('ddFromMonth1')")
            Date2b.Attributes.Add("onclick", "javascript:MakeReadOnly('ddToMonth1')")
            Date2b.Attributes.Add("onfocus", "javascript:MakeReadOnly('ddToMonth1')")
            lstreports.Attributes.Add("ondblclick", "JavaScript:OpenWindow('Report_View.aspx', 'QuickView', 'status=0,top=20,left=70,toolbar=0,height=700,scrollbars=1,resizable=1, width=760')")
            'Close Window
            cmdClose.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/closeglow.gif')")
            cmdClose.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/close.gif')") 'runs the javascript

            cmdViewReports.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/buttons/searchglow.gif')")
            cmdViewReports.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/buttons/search.gif')") 'runs the javascript
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Report_Center.htm','false')")

            LnkHowDoI.Attributes.Add("href", "javascript:DisplayHelp('/how_do_i_apply_report_filters_.htm','false')")
            lstreports.Items.Add("")
            lstreports.Items.Add("")
            lstreports.Items.Add("")
            lstreports.Items.Add("")
            lstreports.Items.Add("")
            lstreports.Items.Add("")
            lstreports.Items.Add("")


            Dim UserId As String
            UserId = Session("gs_UserID")

            On Error Resume Next
            If Session("CurrentModule") <> "" Then
                Select Case Session("CurrentModule")
                    Case "Aging_ReportItems"
                        Aging_ReportItems()
                    Case "Activity_ReportItems"
                        Activity_ReportItems()
                    Case "expense_ReportItems"
                        expense_ReportItems()
                    Case "billing_ReportItems"
                        billing_ReportItems()
                    Case "client_ReportItems"
                        client_ReportItems()
                    Case "company_ReportItems"
                        company_ReportItems()
                    Case "employee_ReportItems"
                        employee_ReportItems()
                    Case "project_ReportItems"
                        project_ReportItems()
                    Case "payment_ReportItems"
                        payment_ReportItems()
                    Case "Analysis_ReportItems"
                        fp_AnalysisReportItems()
                End Select
                lstreports.SelectedValue = Session("Report_Name")
            Else
                Activity_ReportItems()
            End If
        End If



    End Sub

#Region "Aging "
    Private Sub Aging_ReportItems()


        fp_ResetColor()
        LinkButtonAging.Enabled = False
        lblReports.Text = "Aging Reports:"
        lstreports.Items.Clear()

        'Must remember to add new reports to the fp_ImplementMainSecurity section in order for Admin Redo Report Security to work!
        'If no new report has been added at the end of list, the list is reported as NOT Tainted, and no reports change.
        'This insures that existing reports do not change position!!!

        lstreports.Items.Add("Aging Report") 'All Tables :  Key:  Invoices.InvoiceNum - Info pulled from invoices
        lstreports.Items.Add("Aging Summary") 'Tables from Inovice.  Key:  Project
        lstreports.Items.Add("Aging With OverPayments") 'Tables from Invoices. Filters are shaky
        lstreports.Items.Add("Aging With Client Address") 'Test Printing
        lstreports.Items.Add("Aging Report As of") 'Seems to be the same as an Aging Report, except current date is always default
        lstreports.Items.Add("Aging Report(120 Days)")
        lstreports.Items.Add("Aging Credit Balance") 'Invoice Table.  Key: InvoiceNum - Tables pulled from Invoices and Projects.  Filters are shaky.
        lstreports.SelectedIndex = 0 ' This insures the list defaults to the first item as we wish.

        Session("CurrentModule") = "Aging_ReportItems"
        Session("FromNavigator") = False 'Need this or function may try to repeat at inopportune times.
        Session("ModuleTainted") = False 'False = NOT Tainted

        If Not fp_CheckMainSecurity("Aging") Then

            ResetControls()
            EnableControls()
            Session("Report_Name") = lstreports.SelectedItem.Text

            'Make the default settings with All as the default
            Date1a.Enabled = True
            Date1b.Enabled = True
            Date2a.Enabled = True
            Date2b.Enabled = True
            optDate1a.Enabled = True
            optdate1b.Enabled = True
            optDate1a.Text = "All Invoice Dates"
            optDate2a.Enabled = True
            optdate2b.Enabled = True
            optDate2a.Text = "All Transaction Dates"



            'Make the fill functions fire...

            flood_ProjectIds()
            flood_ClientIds()
        Else

            fp_ImplementMainSecurity("Aging")
        End If

    End Sub


#End Region

#Region "Activity "
    Private Sub Activity_ReportItems()

        fp_ResetColor()
        LinkButtonActivity.Enabled = False
        Session("CurrentModule") = "Activity_ReportItems"
        lblReports.Text = Session("Activity_CustomLabel") & " Code Reports:"


        lstreports.Items.Clear()

        'Must remember to add new reports to the fp_ImplementMainSecurity section in order for Admin Redo Report Security to work!
        'If a new report is added anywhere except at the end of list, the list is reported as Tainted, and no reports change.
        'This resets the master list to defaults and insures that existing reports do not change position.  The user will not be able to redo his
        'master report list until all new reports are listed at the end.

        If Session("Activity_CustomLabel") <> "Activity" Then
            lstreports.Items.Add(Session("Activity_CustomLabel") & " Codes Master File") ' All Tables: Key:  wSysCodes.Code

            StoreNames(Session("CurrentModule"), 0, "Activity Codes Master File")
            lstreports.Items.Add(Session("Activity_CustomLabel") & " Codes Master File(Billable)") ' All Tables: Key:  wSysCodes.Code.
            StoreNames(Session("CurrentModule"), 1, "Activity Codes Master File(Billable)")
            lstreports.Items.Add(Session("Activity_CustomLabel") & " Codes Master File(NonBillable)") ' All Tables: Key:  wSysCodes.Code.
            StoreNames(Session("CurrentModule"), 2, "Activity Codes Master File(NonBillable)")
            lstreports.Items.Add(Session("Activity_CustomLabel") & " By Project(Detail)") 'All Tables:  Key:  wSysCodes.Code
            StoreNames(Session("CurrentModule"), 3, "Activity By Project(Detail)")
            lstreports.Items.Add(Session("Activity_CustomLabel") & " Code Groups")
            StoreNames(Session("CurrentModule"), 4, "Activity Code Groups")
            lstreports.Items.Add(Session("Activity_CustomLabel") & " Analysis By Project")
            StoreNames(Session("CurrentModule"), 5, "Activity Analysis By Project")
            lstreports.Items.Add(Session("Activity_CustomLabel") & " Analysis Summary By Project") 'All Tables:  Key:  wSysCodes.Code
            StoreNames(Session("CurrentModule"), 6, "Activity Analysis Summary By Project")
            lstreports.Items.Add("Grouped " & Session("Activity_CustomLabel") & " Codes Master File") 'All Tables:  Key wSysCodes.Code
            StoreNames(Session("CurrentModule"), 7, "Grouped Activity Codes Master File")

            Session("Report_Name") = RetrieveNames(Session("CurrentModule"), 0)

            Session("ModuleTainted") = True
        Else

            lstreports.Items.Add("Activity Codes Master File") 'All Tables: Key wSysCodes.Code
            lstreports.Items.Add("Activity Codes Master File(Billable)") 'All Tables: Key wSysCodes.Code
            lstreports.Items.Add("Activity Codes Master File(NonBillable)") 'All Tables:  Key wSysCodes.Code
            lstreports.Items.Add("Activity By Project(Detail)") 'All Tables: Key wSysCodes.Code
            lstreports.Items.Add("Activity Code Groups")
            lstreports.Items.Add("Activity Analysis By Project")
            lstreports.Items.Add("Activity Analysis Summary By Project") 'Tables: Project, PMStaff, SysCodes. Key: SysCodes Code
            lstreports.Items.Add("Grouped Activity Codes Master File") 'All Tables:  Key wSysCodes.Code

            Session("ModuleTainted") = False
        End If

        Session("FromNavigator") = False 'Need this or function may try to repeat at inopportune times.

        If Not fp_CheckMainSecurity("Activity") Then

            lstreports.SelectedIndex = 0

            If Session("ModuleTainted") = False Then
                Session("Report_Name") = lstreports.SelectedItem.Text
            End If

            ResetControls()
            EnableControls()

            'Make the fill functions fire...
            flood_ActivityIds()

        Else

            fp_ImplementMainSecurity("Activity")

        End If

    End Sub

#End Region

#Region "Expense "
    Private Sub expense_ReportItems()

        fp_ResetColor()
        LinkButtonExpense.Enabled = False
        lblReports.Text = Session("EC_CustomLabel") & " Code Reports:"
        lstreports.Items.Clear()
        Session("CurrentModule") = "expense_ReportItems"
        Session("FromNavigator") = False 'Need this or function may try to repeat at inopportune times.

        'Must remember to add new reports to the fp_ImplementMainSecurity section in order for Admin Redo Report Security to work!
        'If a new report is added anywhere except at the end of list, the list is reported as Tainted, and no reports change.
        'This resets the master list to defaults and insures that existing reports do not change position.  The user will not be able to redo his
        'master report list until all new reports are listed at the end.
        If Session("EC_CustomLabel") <> "Expense" Then
            lstreports.Items.Add(Session("EC_CustomLabel") & " Code Master File(Billable)") 'All Tables: Key:  wSysCodes.Code
            StoreNames(Session("CurrentModule"), 0, "Expense Code Master File(Billable)")
            lstreports.Items.Add(Session("EC_CustomLabel") & " Code Master File(NonBillable)") 'All Tables: Key:  wSysCodes.Code
            StoreNames(Session("CurrentModule"), 1, "Expense Code Master File(NonBillable)")
            lstreports.Items.Add(Session("EC_CustomLabel") & " Codes") 'All Tables: Key:  None

            StoreNames(Session("CurrentModule"), 2, "Expense Codes")
            Session("Report_Name") = RetrieveNames(Session("CurrentModule"), 0)

            Session("ModuleTainted") = True
        Else
            lstreports.Items.Add("Expense Code Master File(Billable)") 'All Tables: Key:  wSysCodes.Code
            lstreports.Items.Add("Expense Code Master File(NonBillable)") 'All Tables: Key:  wSysCodes.Code
            lstreports.Items.Add("Expense Codes") 'All Tables: Key:  None

            Session("ModuleTainted") = False
        End If
        If Not fp_CheckMainSecurity("Expense") Then

            ResetControls()
            EnableControls()
            lstreports.SelectedIndex = 0

            If Session("ModuleTainted") = False Then
                Session("Report_Name") = lstreports.SelectedItem.Text
            End If


            'Make the fill functions fire...
            flood_ExpenseIds()

        Else

            fp_ImplementMainSecurity("Expense")
        End If
    End Sub
#End Region


End Class
