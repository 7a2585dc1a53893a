' Page handlers for the project details view. One prints a budget or contract comparison report,
' filtering by parent project when child projects exist and by the project itself otherwise, then
' opens the report viewer window. Two buttons refresh the page's totals, and a helper sets
' retainer captions from session labels. A static page method saves the project memo through the
' session connection and writes an event-log entry.
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web
Imports System.Web.Configuration
Imports System.IO
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports pCenter = WebSuite.ProjectCenter_frmProjectCenterDetailsView
Imports System.Web.Services
Partial Public Class ProjectCenter_frmProjectCenterDetailsView
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Needs hdnprojid to hold the project ID, plus the session keys "cnGlobal" and "ReportsPath".
    ''' Any exception is shown as a client alert, and the viewer window is not opened.
    ''' </summary>
    Private Sub btnPrintbugeted_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnPrintbugeted.Click
        Dim rptfilename As String
        Dim sFormula As String
        Dim intNoofCopies As Int16
        Dim strPrinters() As String
        Dim strTrays() As String
        Dim strStatus As String
        Dim strReportPath As String

        ReDim strPrinters(0)
        ReDim strTrays(0)
        intNoofCopies = 0
        strStatus = ""
        rptfilename = ""

        Try

            Dim Sqlstr As String
            Dim Count As String

            Sqlstr = "SELECT COUNT(*) FROM PROJECT WHERE Project.ParentProjectID='" & Replace(hdnprojid.Value, "'", "''") & "'"
            Count = mdlGProc.gf_ExecuteQueryScalar(Sqlstr, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            ' If any project names this one as its parent, the report is filtered on
            ' ParentProjectID so that the child projects are reported. Otherwise it is filtered on
            ' the project's own ID. For ID P1 the formula is ({Project.ProjectID} >= 'P1' AND
            ' {Project.ProjectID} <= 'P1'), which matches only P1.
            If Integer.Parse(Count) > 0 Then
                sFormula = "({Project.ParentProjectID} >= '" & Replace(hdnprojid.Value, "'", "''") & "' AND {Project.ParentProjectID} <= '" & Replace(hdnprojid.Value, "'", "''") & "')"
            Else
                sFormula = "({Project.ProjectID} >= '" & Replace(hdnprojid.Value, "'", "''") & "' AND {Project.ProjectID} <= '" & Replace(hdnprojid.Value, "'", "''") & "')"

            End If

            If ddl_type.SelectedItem.Text = "Budget Comparison" Then
                rptfilename = Session("ReportsPath") & "\Budget\Budget_Comparison.rpt"
            Else
                rptfilename = Session("ReportsPath") & "\Budget\Contract Comparison Report.rpt"

            End If


            ' The report file name becomes the name of the browser window. For example, "Contract
            ' Comparison Report" becomes "ContractComparisonReport" once spaces and the listed
            ' symbols are removed.
            Dim rpttitle As String = Path.GetFileNameWithoutExtension(rptfilename)

            Dim strnewTitle As String = rptTitle

            strnewTitle = Replace(strnewTitle, " ", "")
            strnewTitle = Replace(strnewTitle, "(", "")
            strnewTitle = Replace(strnewTitle, ")", "")
            strnewTitle = Replace(strnewTitle, "-", "")
            strnewTitle = Replace(strnewTitle, ",", "")
            strnewTitle = Replace(strnewTitle, "-", "")
            strnewTitle = Replace(strnewTitle, "&", "")
            strnewTitle = Replace(strnewTitle, "+", "")
            Dim strerr As String = ""
            ' The returned string decides the outcome. An empty string opens Report_View.aspx in a
            ' new window, the literal "False" exits without a message, and any other text is shown
            ' as an alert.
            strerr = mdlReports.gp_PrintReportNET("PV", rptfilename, sFormula, intNoofCopies, strPrinters, strTrays, "",
                                                  False, "", False, Nothing, "",
                 False, False, "", Nothing, "", "")

            If strerr = "" Then

                ' ClientScriptManager identifies a block by its type and key, and only the first
                ' block registered under a given pair is emitted for the request.
                Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "MyWin", "<script language=Javascript> var RptWnd=window.open('../ReportCenter/Report_View.aspx','" & strnewTitle & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")
            ElseIf strerr <> "False" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> alert('" & HttpUtility.JavaScriptStringEncode(strerr) & "' ); </script>")
                Exit Sub
            Else
                Exit Sub

            End If


        Catch ex As System.Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> alert('" & HttpUtility.JavaScriptStringEncode(ex.Message) & "' ); </script>")
            Exit Sub
        Finally


        End Try

    End Sub

    Protected Sub cmdRefreshAmt_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefreshAmt.Click
        fp_RefreshComparisonTotals()
    End Sub
    Private Sub fp_GetProjectCustomLabel()
        Label71.Text = CStr(Session("gs_Project_CusLabels_0") & " Retainer Paid")
        Label64.Text = CStr(Session("gs_Project_CusLabels_0") & " Retainer Avail")
    End Sub

    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        fp_RefreshProjectTotals()
    End Sub

    ''' <summary>
    ''' Page method that client script can call without a postback. It relies on
    ''' HttpContext.Current.Session, so it only works when the request carries a session whose
    ''' "cnGlobal" connection is open.
    ''' </summary>
    <WebMethod()>
    Public Shared Sub Updatememo(ByVal projID As String, ByVal txtmemo As String)
        Dim com As OleDbCommand
        Dim SqlStr As String
        Try
            ' OleDb binds "?" placeholders by position, not by name. The two AddWithValue calls
            ' must stay in the same order as the placeholders: memo first, then project ID.
            SqlStr = " update project set ProjectMemo = ? " +
                     " where projectID=?;"
            com = New OleDbCommand(SqlStr, CType(HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection))
            com.Parameters.AddWithValue("@ProjectMemo", Trim(txtmemo))
            com.Parameters.AddWithValue("@projectID", Trim(projID))
            ' An UPDATE returns no result set, so ExecuteScalar yields Nothing. VB compares
            ' Nothing as equal to "", so control goes to the Else branch, which writes the
            ' event-log entry.
            If com.ExecuteScalar <> "" Then
            Else
                Call mdlGProc.WriteToEventLogFile(HttpContext.Current.Session.Item("gs_UserID").ToString, "Projectcenter", "Updated projectmemo", Trim(projID) + " ")
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub


End Class
