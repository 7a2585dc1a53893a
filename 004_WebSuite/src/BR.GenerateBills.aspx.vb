' Builds the billing review page: the user picks a view-by criterion and an ID range, and the page
' turns that choice into an SQL condition on Project, gathers bills into a DataTable and binds it
' to gridBR. Control runs from the refresh button or link through fp_Refresh to cmdBegin_Click,
' which rebuilds the table with fp_CreateDataStructure, fills it through fp_GenerateBills and then
' warns about unapproved time and expense counts. The table, the unapproved counters and the
' detail-click flags are page fields shared by these methods, and the filter is kept in ViewState
' for later post-backs. PreRender wires the client-side lookup scripts for the two ID boxes to
' match the current view-by choice.
#Region "Imports"
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Data
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports WebSuite.WebSuiteReports
Imports System.Web.UI.DataVisualization.Charting

Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
#End Region


Partial Public Class br
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs after the click handlers, so the scripts attached here follow whichever view-by entry
    ''' is selected once any refresh has finished. Both ID boxes share the one lstMatch list and
    ''' pass the view-by combo to GetItemsBR, so the client script can tell what kind of ID is being
    ''' typed.
    ''' </summary>
    Protected Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        Me.txtIDFrom.Attributes.Add("onkeyup", "javascript:GetItemsBR(this,'cmbViewBy',event)")
        Me.txtIDFrom.Attributes.Add("autocomplete", "off")
        Me.txtIDFrom.Attributes.Add("onblur", "javascript:hideListboxBR('lstMatch','txtIDFrom')")
        Me.txtIDTo.Attributes.Add("onkeyup", "javascript:GetItemsBR(this,'cmbViewBy',event)")
        Me.txtIDTo.Attributes.Add("autocomplete", "off")
        Me.txtIDTo.Attributes.Add("onblur", "javascript:hideListboxBR('lstMatch','txtIDTo')")

        'Add dropdown functionality and script
        If cmbViewBy.SelectedIndex = 7 Then
            ' For the eighth view-by entry (index 7) each dropdown link toggles its box between
            ' "*" and empty and then asks GetItemsBR for matches, so one click fills "*" and lists
            ' entries and a second click clears the box.
            lnkListIDFrom.Attributes.Add("onclick", "javascript:if(document.getElementById('txtIDFrom').value=='*') document.getElementById('txtIDFrom').value=''; else{ document.getElementById('txtIDFrom').value='*'; document.getElementById('txtIDFrom').focus();} GetItemsBR(document.getElementById('txtIDFrom'),'cmbViewBy',event);")
            lnkListIDTo.Attributes.Add("onclick", "javascript:if(document.getElementById('txtIDTo').value=='*') document.getElementById('txtIDTo').value=''; else{ document.getElementById('txtIDTo').value='*';document.getElementById('txtIDTo').focus();} GetItemsBR(document.getElementById('txtIDTo'),'cmbViewBy',event)")
            lnkListIDFrom.ImageUrl = "../images/Buttons/dd.gif"
            lnkListIDTo.ImageUrl = "../images/Buttons/dd.gif"
        Else
            ' For every other view-by entry the links call SetList instead, passing the session
            ' value giBR_SkipEmployeeControl into the script as a quoted string, and the icon
            ' switches to the list image to match.
            lnkListIDTo.Attributes.Add("onclick", "javascript:SetList('txtIDTo','cmbViewBy','" & Session("giBR_SkipEmployeeControl") & "')")
            lnkListIDFrom.Attributes.Add("onclick", "javascript:SetList('txtIDFrom','cmbViewBy','" & Session("giBR_SkipEmployeeControl") & "')")
            lnkListIDFrom.ImageUrl = "../images/Buttons/list.gif"
            lnkListIDTo.ImageUrl = "../images/Buttons/list.gif"
        End If

    End Sub

    ''' <summary>
    ''' Both refresh controls go through fp_Refresh, so the image button and the link regenerate
    ''' bills in exactly the same way.
    ''' </summary>
    Protected Sub cmdRefresh_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        fp_Refresh()

    End Sub
    Protected Sub lnkRefresh_Click(sender As Object, e As System.EventArgs) Handles lnkRefresh.Click
        fp_Refresh()
    End Sub
    ''' <summary>
    ''' Clearing ExpenseModified comes after the rebuild, so any expense-change marker set before
    ''' this refresh is dropped once fresh bills are shown.
    ''' </summary>
    Private Sub fp_Refresh()
        cmdBegin_Click()
        Me.ViewState.Item("ExpenseModified") = ""

    End Sub
    ''' <summary>
    ''' Rebuilds the whole review from scratch. The order matters: a new empty table must exist
    ''' before fp_CreateDataStructure adds columns, since adding the same column names to the old
    ''' table would throw, and fp_GenerateBills must fill that table before the grid is bound again.
    ''' </summary>
    Public Sub cmdBegin_Click()
        Dim ls_str As String

        'Clear existing data, recreate data types:
        f_dtBillingReview = Nothing
        f_dtBillingReview = New DataTable

        Me.gridBR.DataSource = Nothing

        'Setting the Session value 
        Session.Item("ResetTEEL") = True

        ' The session markers are reset before new bills are built, so values left from an earlier
        ' run do not carry into this one.
        Session.Item("BR_TEDProjectID") = Nothing

        fp_CreateDataStructure()

        fp_GenerateBills()

        ' Binding happens even when fp_GenerateBills stopped early on a validation error or an
        ' exception; the table then has its columns but no rows added by this run.
        gridBR.DataSource = f_dtBillingReview
        gridBR.DataBind()

        ' The buffer is marked dirty only when rows came back, both in the hidden txtBufferState
        ' field and in the client variables isBufferDirty and gi_DirtyBufferCustomMessageNum; with
        ' no rows the buffer state is left as it was.
        If f_dtBillingReview IsNot Nothing Then
            If f_dtBillingReview.Rows.Count > 0 Then
                'Unable to click on the Approve CheckBox,Because IsBufferDirty is 0.Force this to -1
                txtBufferState.Value = "-1"
                Page.ClientScript.RegisterStartupScript(GetType(br), "MakeBRBufferDirty", "<script language=Javascript> isBufferDirty = -1; gi_DirtyBufferCustomMessageNum = 2; </script>")
            End If
        End If

        ' Builds one alert from the two unapproved counters, which are strings where empty and "0"
        ' both mean none. Example: with fs_UnApprovedTE "3" and fs_UnApprovedEL "2" the text holds
        ' the full time paragraph, a blank line, then the shorter "also found 2" expense
        ' paragraph; with only "2" expenses the full expense paragraph is used alone.
        ls_str = ""

        'Build the message about unapproved time and expense entries
        'See if there are time entries, but not yet approved
        If fs_UnApprovedTE = "" Or fs_UnApprovedTE = "0" Then
        Else
            'the message includes 'Time Record(s)'.
            ls_str = Session("gs_MyProductName") & " found " & fs_UnApprovedTE & " Un-Approved Time Record(s) that are within the time" & vbNewLine
            ls_str = ls_str & "period that you are billing for. Time entries must be Approved before they can be" & vbNewLine
            ls_str = ls_str & "processed for billing." & vbNewLine

            ' Count of UnApproved TE records
            fs_UnApprovedTE = ""

        End If

        'See if there are expense entries, but not yet approved
        If fs_UnApprovedEL = "" Or fs_UnApprovedEL = "0" Then
        Else

            If ls_str = "" Then
                ls_str = Session("gs_MyProductName") & " found " & fs_UnApprovedEL & " Un-Approved Expense Record(s) that are within the time" & vbNewLine
                ls_str = ls_str & "period that you are billing for. Expense entries must be Approved before they can be" & vbNewLine
                ls_str = ls_str & "processed for billing." & vbNewLine
            Else
                ls_str = ls_str & vbNewLine
                ls_str += Session("gs_MyProductName") & " also found " & fs_UnApprovedEL & " Un-Approved Expense Record(s) that are within the time" & vbNewLine
                ls_str = ls_str & "period that you are billing for." & vbNewLine
            End If

        End If
        ' The alert text goes into a JavaScript string, so each vbNewLine becomes a literal \n
        ' escape; no alert appears when both counters were empty or zero.
        If ls_str <> "" Then Alert.Show(ls_str.Replace(vbNewLine, "\n"), "alert")

        ' Initialize values to avoid re-displaying the same message containing information about Approved and unapproved TEs/ELs
        fs_UnApprovedTE = ""
        ' Both counters are cleared whether or not a message was shown, so a later refresh reports
        ' only counts set again before it runs.
        fs_UnApprovedEL = ""

        ' The security lookup for the current user runs only when the grid has rows; reading
        ' gridBR.Rows is valid here because the grid was bound just above.
        If gridBR.Rows.Count > 0 Then
            fp_GetBRSecurity(Session("gs_UserID"))
        End If

        'Boolean value to check whether the ProcessedFlag on the TE/EL screens has to be changed 
        fb_TEDetailsClicked = False
        ' Both detail-click flags return to False on every rebuild, so the processed-flag handling
        ' tied to them starts clear for the new set of bills.
        fb_ELDetailsClicked = False

        ' Runs last, after the grid is rebuilt, and only when fb_DeleteJournalEntries is True; the
        ' LIKE pattern matches every ProjectJournal row whose LinkID ends in the two characters
        ' {}, using the connection held in Session("cnGlobal").
        If fb_DeleteJournalEntries = True Then
            Dim strQuery As String
            'Strikethrough. Deleting row in ProjectJournal table on Begin only if user selected delete yes to the message prompted.
            strQuery = "DELETE FROM ProjectJournal WHERE LinkID Like '%{}'"
            gf_ExecuteQuery(Session("cnGlobal"), strQuery)

        End If

    End Sub


    ' Adds the fields/column that will be stored in the DT
    'This part is called before the Autocreate in the grid
    Private Sub fp_CreateDataStructure()
        ' Columns are added with fixed types: amounts are Double, Hrs is Single, dates are
        ' DateTime and Bill, Joint, BillSched and ProjJointFlag are Boolean, so values written
        ' into a row must convert to these types or the assignment fails. This method must run on
        ' a table with no columns yet, which cmdBegin_Click ensures by creating a new DataTable
        ' first.
        f_dtBillingReview.Columns.Add("G", GetType(System.String))
        f_dtBillingReview.Columns.Add("Inv", GetType(System.String))
        f_dtBillingReview.Columns.Add("ProjectPONum", GetType(System.String))
        f_dtBillingReview.Columns.Add("ProjectID", GetType(System.String))
        f_dtBillingReview.Columns.Add("Description", GetType(System.String))
        f_dtBillingReview.Columns.Add("ContractType", GetType(System.String))
        f_dtBillingReview.Columns.Add("ContractAmount", GetType(System.Double))
        f_dtBillingReview.Columns.Add("DueDate", GetType(System.DateTime))
        f_dtBillingReview.Columns.Add("AmtBilled", GetType(System.Double))
        f_dtBillingReview.Columns.Add("AmtPaid", GetType(System.Double))
        f_dtBillingReview.Columns.Add("AmtOwed", GetType(System.Double))
        f_dtBillingReview.Columns.Add("Hrs", GetType(System.Single))
        f_dtBillingReview.Columns.Add("AmtBillable", GetType(System.Double))
        f_dtBillingReview.Columns.Add("Exp", GetType(System.Double))
        f_dtBillingReview.Columns.Add("RetPaid", GetType(System.Double))
        f_dtBillingReview.Columns.Add("RetApply", GetType(System.Double))
        f_dtBillingReview.Columns.Add("RetAvail", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ClientRetAvail", GetType(System.Double))
        f_dtBillingReview.Columns.Add("Discount", GetType(System.String))
        f_dtBillingReview.Columns.Add("Retainer", GetType(System.String))
        f_dtBillingReview.Columns.Add("RetainageAmt", GetType(System.Double))
        f_dtBillingReview.Columns.Add("RetainageTillDate", GetType(System.Double))
        f_dtBillingReview.Columns.Add("MaxRetainageAmt", GetType(System.Double))
        f_dtBillingReview.Columns.Add("FixedFeeAmt", GetType(System.Double))
        f_dtBillingReview.Columns.Add("AmtNextDue", GetType(System.Double))
        f_dtBillingReview.Columns.Add("Bill", GetType(System.Boolean)) 'NOTE: This field is reserved for use under Cell.Tag. DO NOT CHANGE THIS TYPE.
        f_dtBillingReview.Columns.Add("Joint", GetType(System.Boolean))
        f_dtBillingReview.Columns.Add("ClientID", GetType(System.String))
        f_dtBillingReview.Columns.Add("ParentProject", GetType(System.String))
        f_dtBillingReview.Columns.Add("PhaseDescription", GetType(System.String))
        f_dtBillingReview.Columns.Add("ProjectStatus", GetType(System.String))
        f_dtBillingReview.Columns.Add("ProjMgr", GetType(System.String)) 'Project's EmployeeID (Project Manager)
        f_dtBillingReview.Columns.Add("Row", GetType(System.String)) 'Row identifier for click-based coloring and selection
        f_dtBillingReview.Columns.Add("BillSched", GetType(System.Boolean))
        f_dtBillingReview.Columns.Add("BSDCounter", GetType(System.String)) 'BillSched counter so we know how many scheduled records existed for a given project.
        f_dtBillingReview.Columns.Add("Memo", GetType(System.String))
        f_dtBillingReview.Columns.Add("Memo2", GetType(System.String))
        ' Tax Calculation is changed as per the proper order of calculation
        f_dtBillingReview.Columns.Add("ServiceAmt", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ExpAmt", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ServiceTaxAmt", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ExpTaxAmt", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ProjJointFlag", GetType(System.Boolean))

        f_dtBillingReview.Columns.Add("InvDate", GetType(System.DateTime))
        f_dtBillingReview.Columns.Add("CliConID", GetType(System.String))
        f_dtBillingReview.Columns.Add("MainServiceTaxAmt", GetType(System.Double))
        f_dtBillingReview.Columns.Add("MainExpenseTaxAmt", GetType(System.Double))
        f_dtBillingReview.Columns.Add("MST", GetType(System.Double))
        f_dtBillingReview.Columns.Add("MET", GetType(System.Double))
        f_dtBillingReview.Columns.Add("TermID", GetType(System.String))
        f_dtBillingReview.Columns.Add("CurrencyID", GetType(System.String))

        'New columns added for change order
        f_dtBillingReview.Columns.Add("PercentComplete", GetType(System.Double))
        f_dtBillingReview.Columns.Add("TotalLabour", GetType(System.Double))
        f_dtBillingReview.Columns.Add("TotalExpense", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ServiceAmtBilledtoDate", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ExpAmtBilledtoDate", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ServiceTaxAmtBilledtoDate", GetType(System.Double))
        f_dtBillingReview.Columns.Add("MSTBilledToDate", GetType(System.Double))
        f_dtBillingReview.Columns.Add("METBilledToDate", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ExpTaxAmtBilledToDate", GetType(System.Double))

        f_dtBillingReview.Columns.Add("TaxAmt", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ExtraAmount", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ExtraAmountBilledToDate", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ExtraTaxAmount", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ExtraExpAmount", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ExtraExpTaxAmount", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ExtraTaxAmtBilledToDate", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ExtraExpAmountBilledToDate", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ExtraExpTaxAmtBilledToDate", GetType(System.Double))


        'Adding Custom Label headers for Billing Review 
        ' Updates for 'Project number to 'ID'
        If Session("gs_Project_CusLabels_0") & "" <> "" Then
            ' Appending "" turns a missing session value into an empty string, so the third grid
            ' column is renamed only when a project custom label exists; otherwise the header text
            ' from the markup stays.
            gridBR.Columns.Item(2).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
        End If

        ' Binding the still-empty table here gives the grid its data source before
        ' fp_GenerateBills runs; cmdBegin_Click binds again after rows are filled.
        gridBR.DataSource = f_dtBillingReview
        gridBR.DataBind()

    End Sub


    'This processes the generate bill button - should only be clicked once
    Private Sub fp_GenerateBills()
        ' Turns the view-by choice and ID range into one SQL condition on Project, keeps it and
        ' passes it to the retrieval steps. Each case follows one rule: a blank box takes the
        ' other box's text, and only when both are blank does the run stop with a message.
        Dim ls_Projects As String
        Dim ls_ErrorMessage As String
        ls_ErrorMessage = ""
        ls_Projects = ""

        Try

            'If Project Percentage has been modified, update the project percentages
            If Me.ViewState("fb_PercentageChanged") = True Then
                ' Pending percentage edits are saved before any bill data is read, and the flag is
                ' reset so the update runs once per change rather than on every refresh.
                UpdateProjectPercentages()
                Me.ViewState("fb_PercentageChanged") = False
            End If

            fp_ChangeLtoN()
            Dim lb_Success As Boolean
            lb_Success = True


            ' Case values are compared with the combo text at run time, most of them built from
            ' session custom labels, so renaming a label changes which text selects each branch;
            ' cases are tried top to bottom and the first equal one wins.
            Select Case cmbViewBy.Text


                Case Session("Client_CustomLabel") 'View By Client ID
                    ' Example: From "P100" with To blank makes To "P100", so the filter becomes
                    ' BETWEEN 'P100' AND 'P100' and selects one ID. The blank test uses Trim, but
                    ' the text copied across is untrimmed.
                    If txtIDFrom.Text.Trim = "" Then txtIDFrom.Text = txtIDTo.Text
                    If txtIDTo.Text.Trim = "" Then txtIDTo.Text = txtIDFrom.Text

                    If txtIDFrom.Text.Trim = "" And txtIDTo.Text.Trim = "" Then
                        lb_Success = False
                        ls_ErrorMessage = "You must enter a " & Session("Client_CustomLabel") & " ID before generating bills."
                    Else
                        ' Single quotes are doubled before the text goes inside the SQL literal,
                        ' so an ID such as O'Neil becomes O''Neil and stays one string.
                        ls_Projects = " (Project.ClientID BETWEEN '" & txtIDFrom.Text.Trim().Replace("'", "''") & "' AND '" & txtIDTo.Text.Trim().Replace("'", "''") & "') "
                    End If


                Case Session("gs_Project_CusLabels_0") 'View By Project ID        
                    If txtIDFrom.Text.Trim = "" Then txtIDFrom.Text = txtIDTo.Text
                    If txtIDTo.Text.Trim = "" Then txtIDTo.Text = txtIDFrom.Text

                    ' A non-empty ls_ProjectFromReminder list replaces the typed range entirely
                    ' and is inserted as it stands; only the typed-range branch excludes projects
                    ' whose status is Hold.
                    If txtIDFrom.Text.Trim = "" And txtIDTo.Text.Trim = "" Then
                        lb_Success = False
                        ls_ErrorMessage = "You must enter a " & Session("gs_Project_CusLabels_0") & " ID before generating bills."
                    ElseIf ls_ProjectFromReminder.Trim() <> String.Empty Then
                        'ls_ProjectFromReminder will be used in this filter condition only if the selected criterion is 'Project'.
                        ls_Projects = " (Project.ProjectID in (" + ls_ProjectFromReminder + ")) "
                    Else
                        'ProjectStatus = "Hold" would not want to generate projects, so exclude them. 
                        ls_Projects = " (Project.ProjectID BETWEEN '" & txtIDFrom.Text.Trim().Replace("'", "''") & "' AND '" & txtIDTo.Text.Trim().Replace("'", "''") & "') AND Project.ProjectStatus <> 'Hold' "
                    End If

                ' Project managers are matched on Project.EmployeeID directly, while the
                ' client-manager and the three group cases below reach Project through an IN
                ' subquery on Client, ClientGroupDetail, ProjectGroupDetail or
                ' EmployeeGroupDetail.
                Case Session("gs_Project_CusLabels_0") & " Manager" 'View By Project Manager ID

                    If txtIDFrom.Text.Trim = "" Then txtIDFrom.Text = txtIDTo.Text
                    If txtIDTo.Text.Trim = "" Then txtIDTo.Text = txtIDFrom.Text

                    If txtIDFrom.Text.Trim = "" And txtIDTo.Text.Trim = "" Then
                        lb_Success = False
                        ls_ErrorMessage = "You must enter an " & Session("gs_Project_CusLabels_0") & " Manager" & " before generating bills."
                    Else
                        ls_Projects = " (Project.EmployeeID BETWEEN '" & txtIDFrom.Text.Trim().Replace("'", "''") & "' AND '" & txtIDTo.Text.Trim().Replace("'", "''") & "') "
                    End If


                Case Session("Client_CustomLabel") & " Manager" 'View By Client Manager ID

                    If txtIDFrom.Text.Trim = "" Then txtIDFrom.Text = txtIDTo.Text
                    If txtIDTo.Text.Trim = "" Then txtIDTo.Text = txtIDFrom.Text

                    If txtIDFrom.Text.Trim = "" And txtIDTo.Text.Trim = "" Then
                        lb_Success = False
                        ls_ErrorMessage = "You must enter an " & Session("Client_CustomLabel") & " Manager" & " before generating bills."
                    Else
                        ls_Projects = " (Project.ClientID IN ( SELECT ClientID FROM Client WHERE EmployeeID BETWEEN '" & txtIDFrom.Text.Trim().Replace("'", "''") & "' AND '" & txtIDTo.Text.Trim().Replace("'", "''") & "')) "
                    End If

                Case "Contract Type"
                    If txtIDFrom.Text.Trim = "" Then txtIDFrom.Text = txtIDTo.Text
                    If txtIDTo.Text.Trim = "" Then txtIDTo.Text = txtIDFrom.Text

                    If txtIDFrom.Text.Trim = "" And txtIDTo.Text.Trim = "" Then
                        lb_Success = False
                        ls_ErrorMessage = "You must enter Contract Type before generating bills."
                    Else
                        ' When both boxes hold the same contract type an equality test is used,
                        ' otherwise a BETWEEN range, so a blank box copied from the other always
                        ' lands in the equality branch.
                        If txtIDFrom.Text.Trim() = txtIDTo.Text.Trim() Then
                            ls_Projects = " (Project.ProjectConType = '" & txtIDFrom.Text.Trim().Replace("'", "''") & "') "
                        Else
                            ls_Projects = " (Project.ProjectConType BETWEEN '" & txtIDFrom.Text.Trim().Replace("'", "''") & "' AND '" & txtIDTo.Text.Trim().Replace("'", "''") & "') "
                        End If


                    End If


                Case Session("Client_CustomLabel") & " Group"  'View By Client Group ID

                    If txtIDFrom.Text.Trim = "" Then txtIDFrom.Text = txtIDTo.Text
                    If txtIDTo.Text.Trim = "" Then txtIDTo.Text = txtIDFrom.Text

                    If txtIDFrom.Text.Trim = "" And txtIDTo.Text.Trim = "" Then
                        lb_Success = False
                        ls_ErrorMessage = "You must enter a " & Session("Client_CustomLabel") & " Group before generating bills."
                    Else
                        ls_Projects = " (Project.ClientID IN ( SELECT ClientID FROM ClientGroupDetail WHERE CGID BETWEEN '" & txtIDFrom.Text.Trim().Replace("'", "''") & "' AND '" & txtIDTo.Text.Trim().Replace("'", "''") & "')) "
                    End If

                Case Session("gs_Project_CusLabels_0") & " Group" 'View By Project Group ID


                    If txtIDFrom.Text.Trim = "" Then txtIDFrom.Text = txtIDTo.Text
                    If txtIDTo.Text.Trim = "" Then txtIDTo.Text = txtIDFrom.Text

                    If txtIDFrom.Text.Trim = "" And txtIDTo.Text.Trim = "" Then
                        lb_Success = False
                        ls_ErrorMessage = "You must enter a " & Session("gs_Project_CusLabels_0") & " Group before generating bills."
                    Else
                        ls_Projects = " (Project.ProjectID IN ( SELECT ProjectID FROM ProjectGroupDetail WHERE PGID BETWEEN '" & txtIDFrom.Text.Trim().Replace("'", "''") & "' AND '" & txtIDTo.Text.Trim().Replace("'", "''") & "')) "
                    End If

                Case Session("gs_Project_CusLabels_0") & " Manager Group" 'View By Project Manager Group ID

                    If txtIDFrom.Text.Trim = "" Then txtIDFrom.Text = txtIDTo.Text
                    If txtIDTo.Text.Trim = "" Then txtIDTo.Text = txtIDFrom.Text

                    If txtIDFrom.Text.Trim = "" And txtIDTo.Text.Trim = "" Then
                        lb_Success = False
                        ls_ErrorMessage = "You must enter an " & Session("gs_Project_CusLabels_0") & " Group before generating bills."
                    Else
                        ls_Projects = " (Project.EmployeeID IN ( SELECT EmployeeID FROM EmployeeGroupDetail WHERE EGID BETWEEN '" & txtIDFrom.Text.Trim().Replace("'", "''") & "' AND '" & txtIDTo.Text.Trim().Replace("'", "''") & "')) "
                    End If

                ' Any combo text that equals none of the case values above ends here and stops the
                ' run.
                Case Else
                    lb_Success = False
                    ls_ErrorMessage = "Please select the appropriate value for the View By box before generating bills."

            End Select

            ' On a failed check the message is shown and the method returns before ViewState or
            ' the table are touched, so BR_Filter keeps its previous value and the new table stays
            ' empty.
            If lb_Success = False Then
                Alert.Show(ls_ErrorMessage, "alert")
                Exit Sub
            End If

            ' Kept for fp_ReFillArrays, which retrieves the same bills again on the process post-back.
            ViewState("BR_Filter") = ls_Projects
            'Get the settings for the bill based on our ProjectID condition settings for view by    
            fp_GetProjSettings(ls_Projects)

            ' Clear drops rows but keeps the columns from fp_CreateDataStructure, so the retrieval
            ' calls that follow work on a table with the expected schema.
            f_dtBillingReview.Clear()

            'Place bills not related to recurring transactions
            fp_RetrieveBills(ls_Projects)

            ' Runs after fp_RetrieveBills with the same filter string, so both steps work on one
            ' selection of projects.
            fp_AddRecurringProjects(ls_Projects)

            'Store the last invoice details
            'Strikethrough. This invoice is a temp strike through.
            strTempInvNum = CStr(Session("LastInvNum"))

        Catch ex As Exception
            ' Any exception in the steps above is shown as an alert rather than rethrown, so
            ' cmdBegin_Click still binds whatever rows were added before the failure and goes on
            ' to the unapproved-count message.
            Alert.Show(ex.Message, "alert")
        Finally

        End Try
    End Sub


End Class
