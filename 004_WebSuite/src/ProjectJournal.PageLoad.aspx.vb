' Serves the project journal page, first checking that the session and the journal permission are
' valid and otherwise writing a message and ending the response. On first load it fills the
' dropdowns and applies security and custom labels. It then picks one of three modes from the
' query string: the entry panel when JType is given, the tie-up view when ViewBy is given, or the
' default journal list. On postback it only handles a double-click in the report list, whose
' posted argument goes to fp_PrintReport. fp_FillDDJournal fills the journal type dropdown and
' swaps in session custom labels by row position.
Imports System.Diagnostics
Imports System.Drawing
Imports System.Math
Imports System.Data
Imports System.Data.OleDb
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Partial Public Class ProjectJournal
    Inherits System.Web.UI.Page


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A session ID that does not match the stored one means the session is new or expired;
        ' Response.End stops all further processing of the page.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage) : Response.End()
        End If


        If Session("MainSecurity_PROJECTJOURNAL") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage) : Response.End()
        End If

        ' Builds the title from the first project custom label in the session, followed by "
        ' Journal".
        Me.Page.Title = Session("gs_Project_CusLabels_0") & " Journal"

        gp_AddGlobalClientVar(Page)
        If Not Page.IsPostBack Then
            fp_FillDDJournal()
            gp_FillDateDropdowns(ddFromMonth, ddFromDay, ddFromYear, True)
            gp_FillDateDropdowns(ddToMonth, ddToDay, ddToYear, True)
            gp_FillDateDropdowns(cmbMonth, cmbDay, cmbYear, True)
            fp_GetProjectJournalSecurity(Session("gs_UserID").ToString)

            'Call function to determine global employee or project security
            'Fill in the gsEmpSecurity variable with the appropriate security string
            fp_GetProjectSecurity(Session("gs_UserID").ToString)

            'Call function to set global employee or project security
            'Fills in the a Session("EmpSecurity") or a Session("ProjectSecurity") equal-length string which
            'will be concatenated to the Select statements to limit a user's view
            fp_ImplementProjectJournalSecurity()

            'Added the custom labels code
            fp_SetCustomLabels()

            fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", CStr(Session("MaximumRecords")), False, "")

            gp_SetDDmonthDDdayLocation(ddFromMonth, ddFromDay)
            gp_SetDDmonthDDdayLocation(ddToMonth, ddToDay)

            gp_SetDDmonthDDdayLocation(cmbMonth, cmbDay)

            ' The project ID is HTML-decoded before it is shown, so encoded characters in the link
            ' appear as plain text.
            If Not Request.QueryString("jProjectID") Is Nothing Then
                txtProjectID.Text = Server.HtmlDecode(Request.QueryString("jProjectID"))
            End If

            ' JType opens the new-entry panel in place of the list panel, at the same left and top
            ' position. Appending "" to each query value turns a missing value into an empty
            ' string before it is passed to fp_fillControls.
            If Not Request.QueryString("JType") Is Nothing Then

                pnlProjJournal1.Visible = False

                pnlNewProjJoornal.Visible = True

                pnlNewProjJoornal.Style("left") = pnlProjJournal1.Style("left")
                pnlNewProjJoornal.Style("top") = pnlProjJournal1.Style("top")
                fp_fillControls(Server.HtmlDecode(Request.QueryString("jProjectID") & ""), Session("gs_UserID").ToString & "", Request.QueryString("jLinkID") & "", Request.QueryString("JType") & "")

            ElseIf Not Request.QueryString("ViewBy") Is Nothing Then 'Coming from project tie up

                fp_SetDateToToday(ddFromMonth, ddFromDay, ddFromYear)
                fp_SetDateToToday(ddToMonth, ddToDay, ddToYear)
                ' The ViewBy query value is used directly as the dropdown's index position.
                ddViewBy.SelectedIndex = Request.QueryString("ViewBy")

                fp_FillProjectID()
                fp_PopulateProjectJournalGrid(grdProjectJournal.CurrentPageIndex, False)

                ' Only view index 8 keeps PanList visible; every other view hides it and shows the
                ' project ID textbox and list instead.
                If ddViewBy.SelectedIndex <> 8 Then
                    PanList.Visible = False
                    txtProjectID.Visible = True
                    lstProjID.Visible = True
                End If
                '----------------------------------------------------------------------------------------------
                'Code Block added in order to handle Back button from Project popup in Tie up Project Part
                '----------------------------------------------------------------------------------------------
                Session("PJOpenedFrom") = "Project"
            Else
                fp_SetDateToToday(ddFromMonth, ddFromDay, ddFromYear)
                fp_SetDateToToday(ddToMonth, ddToDay, ddToYear)
                ' The last-user lookup runs only when no project ID came in the query string.
                If Request.QueryString("jProjectID") Is Nothing Then
                    fp_GetLastUserInfo()
                End If
                fp_FillProjectID()
                fp_PopulateProjectJournalGrid(grdProjectJournal.CurrentPageIndex, False)
            End If
            ' A double-click posts back with "lstReporttypes" as the event target and the selected
            ' value as the argument, which the postback branch below checks for.
            lstReporttypes.Attributes.Add("ondblclick", "__doPostBack('lstReporttypes',this.value);")
            ' Both delete controls start disabled on first load.
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
        Else
            If Request.Form(postEventSourceID).Equals("lstReporttypes") Then
                fp_PrintReport(Request.Form(postEventArgumentID))
            End If
        End If
    End Sub


    ''' <summary>
    ''' Binds the journal type dropdown to active journal types, with JType as the value and
    ''' Description as the text.
    ''' </summary>
    Private Sub fp_FillDDJournal()

        Dim dt As System.Data.DataTable = Nothing
        Dim dr As System.Data.DataRow = Nothing

        ddJournalType.DataValueField = "JType"
        ddJournalType.DataTextField = "Description"

        dt = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), "Select Description, JType from ProjectJournaltype where isInActive=0 order by JType", 1, 10, Session("MaximumRecords"), True)

        ' Descriptions are replaced by row position, so the query must return at least ten active
        ' rows. For example, the seventh row (index 6) always shows TECustomLabel, whatever its
        ' stored description.
        dt.Rows(6)("Description") = Session("TECustomLabel")
        dt.Rows(7)("Description") = Session("ELCustomLabel")
        dt.Rows(8)("Description") = Session("VNDRCustonLabel") & " Bill"
        dt.Rows(9)("Description") = Session("PurchaseOrder_CustomLabel")

        ddJournalType.DataSource = dt
        ddJournalType.DataBind()


    End Sub

End Class
