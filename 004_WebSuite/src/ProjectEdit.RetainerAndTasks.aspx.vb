' Backs part of the project edit page: it loads project groups, sends the user to memorized
' invoices, tasks and client contacts, prints retainer invoices and checks phase nesting. Each
' retainer invoice button builds a Crystal selection formula for the current project, or for its
' child projects when it has any, then passes it to gp_PrintReportNET. Depending on the returned
' status, it either shows a message or opens the report viewer window. When the hidden confirm
' field is "True", printing is followed by fp_saveRetainerHistory, which takes a fresh number from
' fp_getRetainerInvNum and inserts a RetainerHistory row inside a shared lock. Database calls go
' through the connection in Session("cnGlobal"), and two methods choose SQL syntax by
' Session("gs_DataProvider").
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.Drawing
Imports System.IO
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class Project_ProjectEdit
    Inherits System.Web.UI.Page



#Region "Page Vars"
    '=========== SHARED VARS
    Private Shared ReadOnly mo_RetainerInvLock As New Object()

#End Region

    ''' <summary>
    ''' Builds a project group list whose ID column packs three values separated by " |. ": the
    ''' group ID, the group name and an inactive flag, while NAME holds the plain name. For PGID 7,
    ''' name Design and IsInActive -1, the SQL branch yields "7 |. Design |. -1".
    ''' </summary>
    Private Sub fp_FillProjGroups()
        '--------------------------------------------------------
        '   4/25/11 - created
        '--------------------------------------------------------
        Dim ls_select As String = String.Empty

        ' Any provider name other than "SQL", compared case-insensitively, takes the Access-syntax
        ' branch.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ' The CASE turns any IsInActive value other than '-1' into '0', and coalesce turns a
            ' null name into an empty string, so a null name does not null out the whole packed
            ' ID.
            ls_select = "SELECT " & _
                        " PGID + ' |. ' +coalesce(PGNAME,'') " & _
                                 "+ ' |. ' + (CASE WHEN ProjectGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) " & _
                        "AS ID, PGNAME AS NAME" & _
                        " from ProjectGroup ;"
        Else 'ACCESS
            ' Access syntax joins the parts with & and writes IsInActive as stored, without the
            ' CASE mapping used for SQL.
            ls_select = "SELECT " & _
                        " PGID & "" |. ""  & PGNAME& "" |. ""  & IsInActive " & _
                        "AS ID, PGNAME AS NAME" & _
                        " from ProjectGroup ;"
        End If
        Try
            ' dt is not declared in this method, so the loaded table stays reachable after it
            ' returns, as well as being put in session below.
            dt = gf_GetDataTable(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), ls_select, 0, 100, Session("MaximumRecords"), False)

            ' The table is kept in session as ProjGroupData; if the load throws, the Catch reports
            ' the error and leaves any earlier value in place.
            Session("ProjGroupData") = dt '  store table in session variable
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the group list whenever the group text changes. If a ProjectID is present in the
    ''' request, it then passes the trimmed ID to gp_GetLstGroup together with lstGroups.
    ''' </summary>
    Protected Sub txtProjGrp_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProjGrp.TextChanged
        '--------------------------------------------------------
        '   7.01.10 - created
        '--------------------------------------------------------
        proFillLstGroup()
        ' Request.Params searches form, cookie and server variables as well as the query string.
        If Request.Params("ProjectID") IsNot Nothing Then
            gp_GetLstGroup(Request.Params("ProjectID").ToString.Trim, "Project", lstGroups)
        End If
    End Sub

    ''' <summary>
    ''' Hands off to the memorized invoices page with a fresh GUID as transaction ID, the lblID text
    ''' as invoice number, the contract amount as bill amount and the trimmed project name. Each
    ''' user value is URL-encoded so that spaces, ampersands or quotes in it cannot split the query
    ''' string.
    ''' </summary>
    Protected Sub lnkMemorize_Click(sender As Object, e As EventArgs) Handles lnkMemorize.Click
        '---------------------------------------------------------------
        '   9/16/11 - Created
        '---------------------------------------------------------------
        Dim ls_Params As String = "TransactionID=" & Guid.NewGuid.ToString & "&TransactionInvNum=" & Server.UrlEncode(lblID.Text) &
                                  "&TransactionInvBillAmt=" & Server.UrlEncode(txtContractAmt.Text) & "&CalledFrom=Project&pName=" & Server.UrlEncode(txtName.Text.Trim)
        ' Response.Redirect with its default argument ends the current response, so nothing after
        ' this line runs.
        Response.Redirect("../Billing/MemorizedInvoicesMain.aspx?" & ls_Params)
    End Sub

    ''' <summary>
    ''' Prints the plain retainer invoice. The two handlers below repeat the same sequence with
    ''' other report files: pick the filter field, build the report path and window title, run the
    ''' report, then react to the returned status.
    ''' </summary>
    Protected Sub lnkRetainerInvoice1_Click(sender As Object, e As EventArgs) Handles lnkRetainerInvoice1.Click
        '**************************
        '   4.01.15 - Created from replicated code(MemorizeExpensesMain.aspx.vb)
        '**************************
        Dim ls_Report_Path As String
        ' These are single-element arrays passed as formula names and values; this handler puts
        ' nothing into them.
        Dim larr_formula(0) As String
        Dim larr_value(0) As String
        '.... Prepare report
        Dim ll_report_type As Short = 0
        Dim ls_status As String = ""
        Dim ls_windowtitle As String
        Dim ls_where As String
        '-----
        ls_Report_Path = ""
        '.... Execute report
        Try
            ' Counts projects whose ParentProjectID equals this project's ID. A quote in the ID is
            ' doubled first, so an ID such as AB'1 becomes AB''1 inside the literal.
            ls_where = "SELECT COUNT(*) FROM PROJECT WHERE Project.ParentProjectID='" & Replace(lblID.Text, "'", "''") & "'"
            ' If the count cannot be parsed, control goes to the Catch, which reports the error
            ' and skips the history save below.
            If Integer.Parse(gf_ExecuteQueryScalar(ls_where, Session("cnGlobal"))) > 0 Then
                ' When child projects exist, the Crystal formula selects by ParentProjectID. Both
                ' bounds equal the same ID, so the range matches exactly that value; for example,
                ' ID 1020 gives {Project.ParentProjectID} >= '1020' AND {Project.ParentProjectID}
                ' <= '1020'.
                ls_where = "({Project.ParentProjectID} >= '" & Replace(lblID.Text, "'", "''") & "' AND" &
                " {Project.ParentProjectID} <= '" & Replace(lblID.Text, "'", "''") & "')"
            Else
                ' Without children, the same exact-match range is applied to ProjectID, so only
                ' this project is selected.
                ls_where = "({Project.ProjectID} >= '" & Replace(lblID.Text, "'", "''") & "' AND" &
                " {Project.ProjectID} <= '" & Replace(lblID.Text, "'", "''") & "')"
            End If

            ' The report file sits in the Payment folder under the path held in
            ' Session("ReportsPath").
            ls_Report_Path = Session("ReportsPath") & "\Payment\Retainer Invoice.rpt"

            Dim ls_DefaultFileName As String
            ls_DefaultFileName = Path.GetFileNameWithoutExtension(ls_Report_Path)

            ' The window title is the file name with spaces, brackets, hyphens, commas, ampersands
            ' and plus signs removed, so "Retainer Invoice" becomes "RetainerInvoice" for use as
            ' the window.open name.
            ls_windowtitle = ls_DefaultFileName
            ls_windowtitle = Replace(ls_windowtitle, " ", "")
            ls_windowtitle = Replace(ls_windowtitle, "(", "")
            ls_windowtitle = Replace(ls_windowtitle, ")", "")
            ls_windowtitle = Replace(ls_windowtitle, "-", "")
            ls_windowtitle = Replace(ls_windowtitle, ",", "")
            ls_windowtitle = Replace(ls_windowtitle, "-", "")
            ls_windowtitle = Replace(ls_windowtitle, "&", "")
            ls_windowtitle = Replace(ls_windowtitle, "+", "")

            '.... Execute Report
            ls_status = gp_PrintReportNET("PV", ls_Report_Path, ls_where, ll_report_type, larr_formula, larr_value,
                                          "", False, "", False, Nothing, "", False, False, "", Nothing, "", "")


            gp_PrintReportNET("PV", ls_DefaultFileName, ls_where, ll_report_type, larr_formula, larr_value, "", False, "",
                              False, Nothing, "", False, False, "", Nothing, "", "")
            ' An empty status opens the viewer page and "False" shows nothing. Any other text is
            ' shown in an alert, encoded with JavaScriptStringEncode so that quotes in the message
            ' cannot end the script string.
            If ls_status <> "" Then
                If ls_status <> "False" Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message",
                        "<script language=Javascript> alert('" & System.Web.HttpUtility.JavaScriptStringEncode(ls_status) & "' ); </script>")

                End If
            Else

                ' The window.open name comes from ls_windowtitle; a browser reuses an already open
                ' window that has the same name.
                Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "MyWin",
                    "<script language=Javascript> var RptWnd=window.open('../ReportCenter/Report_View.aspx','" & ls_windowtitle &
                    "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")

            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex)
            Exit Sub
        End Try

        ' This runs only when the report step did not throw; history is then saved whenever the
        ' confirm field holds "True". Each save draws a new invoice number.
        If hiddenconfirmRetainerInvoice.Value = "True" Then
            ' Passes the trimmed project ID and client text; the amount is read inside
            ' fp_saveRetainerHistory from mskRetainerAmt.
            fp_saveRetainerHistory(lblID.Text.Trim, txtClientAjax.Text.Trim)
        End If

    End Sub

    ''' <summary>
    ''' Repeats the steps of lnkRetainerInvoice1_Click using the retainer invoice report with memo;
    ''' its window title comes out as "RetainerInvoicewithmemo".
    ''' </summary>
    Protected Sub lnkRetainerInvoice2_Click(sender As Object, e As EventArgs) Handles lnkRetainerInvoice2.Click
        '**************************
        '   4.01.15 - Created from replicated code(MemorizeExpensesMain.aspx.vb)
        '**************************
        Dim ls_Report_Path As String
        Dim larr_formula(0) As String
        Dim larr_value(0) As String
        '.... Prepare report
        Dim ll_report_type As Short = 0
        Dim ls_status As String = ""
        Dim ls_windowtitle As String
        Dim ls_where As String


        ls_Report_Path = ""
        '.... Execute report
        Try
            ' Same parent check as above: any child project switches the selection to
            ' ParentProjectID.
            ls_where = "SELECT COUNT(*) FROM PROJECT WHERE Project.ParentProjectID='" & Replace(lblID.Text, "'", "''") & "'"
            If Integer.Parse(gf_ExecuteQueryScalar(ls_where, Session("cnGlobal"))) > 0 Then
                ls_where = "({Project.ParentProjectID} >= '" & Replace(lblID.Text, "'", "''") & "' AND" &
                " {Project.ParentProjectID} <= '" & Replace(lblID.Text, "'", "''") & "')"
            Else
                ls_where = "({Project.ProjectID} >= '" & Replace(lblID.Text, "'", "''") & "' AND" &
                " {Project.ProjectID} <= '" & Replace(lblID.Text, "'", "''") & "')"
            End If

            ls_Report_Path = Session("ReportsPath") & "\Payment\Retainer Invoice with memo.rpt"

            Dim ls_DefaultFileName As String
            ls_DefaultFileName = Path.GetFileNameWithoutExtension(ls_Report_Path)

            ls_windowtitle = ls_DefaultFileName
            ls_windowtitle = Replace(ls_windowtitle, " ", "")
            ls_windowtitle = Replace(ls_windowtitle, "(", "")
            ls_windowtitle = Replace(ls_windowtitle, ")", "")
            ls_windowtitle = Replace(ls_windowtitle, "-", "")
            ls_windowtitle = Replace(ls_windowtitle, ",", "")
            ls_windowtitle = Replace(ls_windowtitle, "-", "")
            ls_windowtitle = Replace(ls_windowtitle, "&", "")
            ls_windowtitle = Replace(ls_windowtitle, "+", "")

            '.... Execute Report
            ls_status = gp_PrintReportNET("PV", ls_Report_Path, ls_where, ll_report_type, larr_formula, larr_value,
                                          "", False, "", False, Nothing, "", False, False, "", Nothing, "", "")


            gp_PrintReportNET("PV", ls_DefaultFileName, ls_where, ll_report_type, larr_formula, larr_value, "", False, "",
                              False, Nothing, "", False, False, "", Nothing, "", "")
            If ls_status <> "" Then
                If ls_status <> "False" Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message",
                        "<script language=Javascript> alert('" & System.Web.HttpUtility.JavaScriptStringEncode(ls_status) & "' ); </script>")

                End If
            Else

                Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "MyWin",
                    "<script language=Javascript> var RptWnd=window.open('../ReportCenter/Report_View.aspx','" & ls_windowtitle &
                    "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")

            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex)
            Exit Sub
        End Try

        ' As in the first handler, the history row is written only after the report step finished
        ' without an exception.
        If hiddenconfirmRetainerInvoice.Value = "True" Then
            fp_saveRetainerHistory(lblID.Text.Trim, txtClientAjax.Text.Trim)
        End If

    End Sub

    ''' <summary>
    ''' Repeats the same steps for the Template-2 retainer invoice report.
    ''' </summary>
    Protected Sub lnkRetainerInvoice3_Click(sender As Object, e As EventArgs) Handles lnkRetainerInvoice3.Click
        '**************************
        '   4.01.15 - Created from replicated code(MemorizeExpensesMain.aspx.vb)
        '**************************
        Dim ls_Report_Path As String
        Dim larr_formula(0) As String
        Dim larr_value(0) As String
        '.... Prepare report
        Dim ll_report_type As Short = 0
        Dim ls_status As String = ""
        Dim ls_windowtitle As String
        Dim ls_where As String


        ls_Report_Path = ""
        '.... Execute report
        Try
            ls_where = "SELECT COUNT(*) FROM PROJECT WHERE Project.ParentProjectID='" & Replace(lblID.Text, "'", "''") & "'"
            If Integer.Parse(gf_ExecuteQueryScalar(ls_where, Session("cnGlobal"))) > 0 Then
                ls_where = "({Project.ParentProjectID} >= '" & Replace(lblID.Text, "'", "''") & "' AND" &
                " {Project.ParentProjectID} <= '" & Replace(lblID.Text, "'", "''") & "')"
            Else
                ls_where = "({Project.ProjectID} >= '" & Replace(lblID.Text, "'", "''") & "' AND" &
                " {Project.ProjectID} <= '" & Replace(lblID.Text, "'", "''") & "')"
            End If

            ls_Report_Path = Session("ReportsPath") & "\Payment\Retainer Invoice (Template-2).rpt"

            Dim ls_DefaultFileName As String
            ls_DefaultFileName = Path.GetFileNameWithoutExtension(ls_Report_Path)

            ' For "Retainer Invoice (Template-2)", the stripping below yields
            ' "RetainerInvoiceTemplate2".
            ls_windowtitle = ls_DefaultFileName
            ls_windowtitle = Replace(ls_windowtitle, " ", "")
            ls_windowtitle = Replace(ls_windowtitle, "(", "")
            ls_windowtitle = Replace(ls_windowtitle, ")", "")
            ls_windowtitle = Replace(ls_windowtitle, "-", "")
            ls_windowtitle = Replace(ls_windowtitle, ",", "")
            ls_windowtitle = Replace(ls_windowtitle, "-", "")
            ls_windowtitle = Replace(ls_windowtitle, "&", "")
            ls_windowtitle = Replace(ls_windowtitle, "+", "")

            '.... Execute Report
            ls_status = gp_PrintReportNET("PV", ls_Report_Path, ls_where, ll_report_type, larr_formula, larr_value,
                                          "", False, "", False, Nothing, "", False, False, "", Nothing, "", "")


            gp_PrintReportNET("PV", ls_DefaultFileName, ls_where, ll_report_type, larr_formula, larr_value, "", False, "",
                              False, Nothing, "", False, False, "", Nothing, "", "")
            If ls_status <> "" Then
                If ls_status <> "False" Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message",
                        "<script language=Javascript> alert('" & System.Web.HttpUtility.JavaScriptStringEncode(ls_status) & "' ); </script>")

                End If
            Else

                Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "MyWin",
                    "<script language=Javascript> var RptWnd=window.open('../ReportCenter/Report_View.aspx','" & ls_windowtitle &
                    "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")

            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex)
            Exit Sub
        End Try

        If hiddenconfirmRetainerInvoice.Value = "True" Then
            fp_saveRetainerHistory(lblID.Text.Trim, txtClientAjax.Text.Trim)
        End If

    End Sub


    ''' <summary>
    ''' Returns the next free retainer invoice number, built as prefix, number and suffix. The
    ''' counter comes from the RETAINER_INV_NUMBER setting, defaults to 1000 when blank, and is
    ''' raised by one before use. Each candidate already present in RetainerHistory bumps it again.
    ''' For example, setting 1000, prefix "R" and no suffix gives R1001, or R1002 if R1001 is taken.
    ''' </summary>
    Private Function fp_getRetainerInvNum(Optional ls_UpdateInvNum As Boolean = True) As String
        '************************************************************************
        '   4.17.06
        ' 9-19-08 - changed code to pick up transactionInvNum =  and transactionInvNum = then return value from "select count() query"
        '   4.24.15 - Converted from ML to VB.net
        '************************************************************************
        Dim ls_Prefix As String = ""
        Dim ls_Suffix As String = ""
        Dim ls_RetainerInvoiceNumber As String = ""
        Dim object_CurInvNum As Object
        Dim ls_InvNum As String
        Dim ls_query As String
        '.... Obtain next invoice number
        ls_RetainerInvoiceNumber = gf_GetSettings(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "RETAINER_INV_NUMBER", "", False, "")
        If ls_RetainerInvoiceNumber.Trim = "" Then
            ' Assigning 1000 to a String stores "1000", so the CInt below can still parse it.
            ls_RetainerInvoiceNumber = 1000
        End If

        '.... Obtain prefix and suffix
        ls_Prefix = gf_GetSettings(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "RETAINER_INV_NUMBER_PREFIX", "", False, "")
        ls_Suffix = gf_GetSettings(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "RETAINER_INV_NUMBER_SUFIX", "", False, "")

        '.... Increment retainer number and concatenate
        ls_RetainerInvoiceNumber = CStr(CInt(ls_RetainerInvoiceNumber) + 1)

        ' A non-numeric setting has already made CInt throw to the caller by this point. ViewState
        ' keeps the bare number without prefix or suffix, and the retry loop updates it again.
        ViewState("ls_RetainerNumber") = ls_RetainerInvoiceNumber
        ls_InvNum = ls_Prefix & ls_RetainerInvoiceNumber & ls_Suffix

        '.... Make sure invoice number does not already exists
        ' 9-19-08 - changed code to pick up transactionInvNum =  and transactionInvNum = then return value from "select count() query"

        Do While True
            ' Counts existing rows with exactly this invoice number; quotes in the candidate are
            ' doubled for the literal.
            ls_query = "SELECT COUNT(TransactionInvNum) " &
                       "FROM RetainerHistory WHERE TransactionInvNum='" & Replace(ls_InvNum, "'", "''") & "';"
            object_CurInvNum = gf_ExecuteQueryScalar(ls_query, Session("cnGlobal"))
            ' Any non-empty count other than "0" means the number is taken. The loop stops at the
            ' first free candidate, so it runs once for each consecutive taken number.
            If object_CurInvNum.ToString <> "" And object_CurInvNum.ToString <> "0" Then
                '.... Invoice number already exists, need to get new one
                ls_RetainerInvoiceNumber = CStr(CInt(ls_RetainerInvoiceNumber) + 1)
                ViewState("ls_RetainerNumber") = ls_RetainerInvoiceNumber
                ls_InvNum = ls_Prefix & ls_RetainerInvoiceNumber & ls_Suffix
            Else
                Exit Do
            End If
        Loop

        '.... Save new next invoice number
        If ls_UpdateInvNum = True Then
            ' Only the bare number is written back. Passing False leaves the setting unchanged, so
            ' a later call returns the same number again unless that number has since been used in
            ' RetainerHistory.
            gf_WriteSettings(DirectCast(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "RETAINER_INV_NUMBER", ls_RetainerInvoiceNumber, False, "")
        End If

        fp_getRetainerInvNum = ls_InvNum
    End Function

    ''' <summary>
    ''' Inserts one RetainerHistory row for the project and client. The row has an empty memo, the
    ''' mskRetainerAmt amount passed through gf_ConvertNumToUSDecimal, a new invoice number, a new
    ''' braced GUID, and the current UTC time in the three date columns.
    ''' </summary>
    Private Sub fp_saveRetainerHistory(pProjectID As String, pClientID As String)
        '************************************************************************
        '   4.17.06
        ' 9-2-09 - added code to change the transaction date to reflect the invoice date of the retainer
        '   4.24.15 - Converted from ML to VB.net
        '************************************************************************
        Dim ls_query As String = ""
        ' The lock is shared by every instance of this page in the process, so two requests cannot
        ' both read the same counter before either writes it back; separate processes are not
        ' covered.
        SyncLock mo_RetainerInvLock
        Try
            '.... Build query
            ls_query = "INSERT INTO RetainerHistory (ProjectID, ClientID, "
            ls_query = ls_query & "TransactionMemo, TransactionInvBillAmt, TransactionInvNum, "
            ls_query = ls_query & "TransactionID, TransactionDate, InvoiceDate, LastUpdated"
            ls_query = ls_query & " ) VALUES ("
            ls_query = ls_query & "'" & Replace(pProjectID, "'", "''") & "', "
            ls_query = ls_query & "'" & Replace(pClientID, "'", "''") & "', "
            ls_query = ls_query & "'', "
            ls_query = ls_query & "" & gf_ConvertNumToUSDecimal(mskRetainerAmt.Text) & ", "
            ' Calling fp_getRetainerInvNum here writes the advanced counter while the query is
            ' still being built, so if the insert below fails, the setting stays advanced.
            ls_query = ls_query & "'" & Replace(fp_getRetainerInvNum(), "'", "''") & "', "

            'added code below 9-2-09
            If UCase(Session("gs_DataProvider")) = "JET" Then
                ' Jet gets a GUID literal and #-delimited dates. TransactionDate and InvoiceDate
                ' share one form, while LastUpdated is built with the second MakeUSDATE argument
                ' set to True.
                ls_query = ls_query & " {guid {" & Guid.NewGuid().ToString & "}}, "
                ls_query = ls_query & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), False) & "#,"
                ls_query = ls_query & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), False) & "#,"
                ls_query = ls_query & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#)"

            Else 'SQL
                ' Any provider other than "JET" gets a quoted braced GUID and quoted date strings,
                ' in the same column order as the Jet branch.
                ls_query = ls_query & " '{" & Guid.NewGuid().ToString & "}', "
                ls_query = ls_query & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), False) & "',"
                ls_query = ls_query & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), False) & "',"
                ls_query = ls_query & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "')"
            End If

            '.... Run the query
            gf_ExecuteQuery(Session("cnGlobal"), ls_query)
        Catch ex As Exception
            ' Failures are reported and not rethrown inside the lock, and the lock is released at
            ' End SyncLock in both cases.
            gp_ExceptionHandler(ex)
        End Try
        End SyncLock

    End Sub

#Region "Tasks"

    ''' <summary>
    ''' Both this image button and lnkViewTasks go through fp_RedirecttoToDo, so the permission
    ''' check lives in one place.
    ''' </summary>
    Protected Sub cmdViewTasks_Click(sender As Object, e As ImageClickEventArgs) Handles cmdViewTasks.Click
        '----------------------------------------------
        '   3.028.18
        '----------------------------------------------
        fp_RedirecttoToDo()
        '----------------------------------------------

    End Sub

    ''' <summary>
    ''' Opens the task list for this project when gf_GetSingleSecuritySetting(55, 0, 5) returns
    ''' True. Otherwise it shows a permissions alert and stays on the page.
    ''' </summary>
    Private Sub fp_RedirecttoToDo()
        '----------------------------------------------
        '   3.28.18
        '----------------------------------------------

        If (gf_GetSingleSecuritySetting(55, 0, 5)) = True Then
            ' ProjectID is taken from Session("ProjectID") and the linked record ID from lblID;
            ' both are URL-encoded, and EntryType is sent as 3.
            Response.Redirect("../ToDo/Tasks.aspx?ProjectID=" & Server.UrlEncode(Session("ProjectID")) &
                              "&pParticularLinkedRecordID=" & Server.UrlEncode(lblID.Text) & "&EntryType=" & 3)
        Else
            Alert.Show("You need a higher level of permissions to access this feature.", "alert")
            Exit Sub
        End If
    End Sub

    Protected Sub lnkViewTasks_Click(sender As Object, e As EventArgs) Handles lnkViewTasks.Click
        '----------------------------------------------
        '   3.28.18
        '----------------------------------------------
        fp_RedirecttoToDo()
    End Sub

    Protected Sub lnkTasks_Click(sender As Object, e As EventArgs) Handles lnkTasks.Click
        ' Passes Nothing for sender and event arguments; cmdTasks_Click does not read either one.
        cmdTasks_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Checks gf_GetSingleSecuritySetting(55, 1, 5); only the failing case does anything visible,
    ''' which is showing the permissions alert.
    ''' </summary>
    Protected Sub cmdTasks_Click(sender As Object, e As ImageClickEventArgs) Handles cmdTasks.Click
        '----------------------------------------------
        '   3.28.18
        '----------------------------------------------
        If (gf_GetSingleSecuritySetting(55, 1, 5)) = True Then
            Exit Sub
        Else
            Alert.Show("You need a higher level of permissions to access this feature.", "alert")
            Exit Sub
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Returns False when the project named in txtProjPhase already has three ancestors, and in
    ''' that case also clears the phase checkbox and parent text and shows an alert. It follows
    ''' ParentProjectID up to three steps. With a chain A above B above C above D, choosing D as
    ''' parent fails because C, B and A are found, while choosing C passes because A has no parent.
    ''' An unchecked box or empty text returns True without running any queries.
    ''' </summary>
    Private Function fp_CheckPhasedProject() As Boolean
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '---------------------------------------------------
        '   9/29/09 - retained from V7
        '---------------------------------------------------
        Dim ls_SQLstring As String
        Dim ls_Result As String
        Dim lb_Return As Boolean

        lb_Return = True

        If (chkProjectIsPhase.Checked AndAlso txtProjPhase.Text <> "") Then
            ' A phased project cannot be in a phase, so we need to do some checking first
            ' Check if target project is a phase already - can't nest a project if it's a phase already
            ls_SQLstring = "SELECT ParentProjectID FROM Project " &
                "WHERE ProjectID = '" & Replace(txtProjPhase.Text, "'", "''") & "' ;"
            ls_Result = gf_ExecuteQueryScalar(ls_SQLstring, Session("cnGlobal"))

            ' An empty result means the target has no parent here, so the walk ends and the
            ' function returns True.
            If ls_Result <> "" Then
                '...1st Phase nested, check one level deeper.
                ls_SQLstring = "SELECT ParentProjectID FROM Project " &
                   "WHERE ProjectID = '" & Replace(ls_Result, "'", "''") & "' ;"
                ls_Result = gf_ExecuteQueryScalar(ls_SQLstring, Session("cnGlobal"))
                If ls_Result <> "" Then
                    '...2nd Phase nested, check one level deeper.
                    ls_SQLstring = "SELECT ParentProjectID FROM Project " &
                       "WHERE ProjectID = '" & Replace(ls_Result, "'", "''") & "' ;"
                    ls_Result = gf_ExecuteQueryScalar(ls_SQLstring, Session("cnGlobal"))
                    If ls_Result <> "" Then
                        ' Both inputs are cleared so that the form no longer names the rejected
                        ' parent.
                        chkProjectIsPhase.Checked = False
                        txtProjPhase.Text = ""
                        lb_Return = False
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message",
                            "<script language=Javascript> alert('Project cannot be assigned as a Phase at this level.'); </script>")
                    Else
                        lb_Return = True
                    End If
                Else
                    lb_Return = True
                End If
            Else
                lb_Return = True
            End If
        End If

        Return lb_Return
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    End Function
    ''' <summary>
    ''' The session flag is set only after fp_PopulateAjaxTable(False) returns, so it stays unset if
    ''' that call throws.
    ''' </summary>
    Protected Sub chkFilters_CheckedChanged(sender As Object, e As EventArgs) Handles chkFilters.CheckedChanged
        fp_PopulateAjaxTable(False)
        Session("dblPostBack") = True
    End Sub


#Region " ShowClientContact"

    ''' <summary>
    ''' Sends the user to the client contact page, naming this page in pIsCallingPage.
    ''' </summary>
    Protected Sub imgClientContact_Click(sender As Object, e As ImageClickEventArgs) Handles imgClientContact.Click
        Response.Redirect("../Client/ClientContact.aspx?pIsCallingPage=ProjectEdit")
    End Sub

#End Region

End Class
