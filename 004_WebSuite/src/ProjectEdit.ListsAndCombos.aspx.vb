' Builds the lookup data for the project edit page and handles its save click. Client, staff and
' project lists are queried with SQL whose concatenation syntax depends on the session's
' gs_DataProvider; they are stored in session for the page's autocomplete script, while terms,
' currencies, fee schedules, budgets, contacts and estimates are bound straight to dropdowns. Each
' list sits in its own Try block, so one failing query does not stop the rest from loading. All
' methods read the connection in cnGlobal, gs_UserID and MaximumRecords from session, so those
' must be set before any of them runs.
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Project_ProjectEdit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Passing FloodClientOnly as True refreshes only the client table and returns before the staff
    ''' and project queries. Exceptions in each section are caught and dropped, so later sections
    ''' still run.
    ''' </summary>
    Private Sub fp_PopulateAjaxTable(Optional ByVal FloodClientOnly As Boolean = False)
        'Purpose:   Objective of this function is to populate all the middle tables for client, staff & project
        '           This table is then populated by javascript in main page. Once populated, it is hidden in 
        '           body of the webpage. This allows javascript to populate the textboxes using regular expression.
        Dim sSql As String
        Dim oDr As DataRow
        Dim oDt As DataTable

        Dim sWhere As String
        Dim sEmpID As String
        Dim oErr As Exception

        'Client Middle table for the ajax autocomplete extender

        Try
            ' The SQL Server branch joins with + and wraps each part in coalesce so a null name
            ' does not blank the whole string; the other provider joins with &. For client C01,
            ' Smith, Ann, no company, employee E1 the ID reads "C01 |. Smith |. Ann |.  |. E1",
            ' which the page script splits on the " |. " marker.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql = "SELECT Client.ClientID, Client.ClientID + ' |. ' + coalesce(ClientLName,'') + ' |. ' + coalesce(ClientFName,'') + ' |. ' +  coalesce(ClientCompany,'') + ' |. ' + coalesce(EmployeeID,'') as ID FROM Client "
            Else
                sSql = "SELECT Client.ClientID, Client.ClientID & "" |. ""  & ClientLName & "" |. ""   & ClientFName & "" |. ""  & ClientCompany & "" |. ""  & EmployeeID  as ID  FROM Client "
            End If
            ' Only when security is on, employee control is not skipped and the user is not
            ' SUPERVISOR, clients are limited to those owning a project that EmployeeControl lists
            ' for the user with ControlType 1. Single quotes in the user ID are doubled so it
            ' stays inside its SQL literal.
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
                    And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                sSql = sSql & "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                sSql = sSql & "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                sSql = sSql & "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                sSql = sSql & "ON Project.ProjectID = EC2.ControlID) EC "
                sSql = sSql & "ON Client.ClientID = EC.ClientID "
            End If
            sSql = sSql & " WHERE (Status = 'Active'  OR Status Is Null) "

            ' The user's CLIENT_FILTERS setting goes verbatim into IN(...), so it must already be
            ' a comma-separated list of quoted IDs. It applies only while the filter checkbox is
            ' ticked and the setting is non-empty.
            sWhere = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "CLIENT_FILTERS", "", True, UCase(Session("gs_UserID")))
            If chkFilters.Checked = True Then
                If sWhere <> "" Then
                    sSql = sSql & "AND Client.ClientID IN(" & sWhere & ") "
                End If
            End If

            sSql = sSql & " ORDER BY Client.ClientID;"

            oDt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSql, 0, 10, CType(Session("MaximumRecords"), Integer), True)
            ' A blank row is inserted at position 0 so the list starts with an empty choice; only
            ' the first column, ClientID, is set on it.
            oDr = oDt.NewRow()
            oDr(0) = ""
            oDt.Rows.InsertAt(oDr, 0)

            'RequiredTable object contains the Clients data
            CType(Session("ClientData"), DataTable).Clear()
            Session("ClientData") = oDt
        Catch oErr
        End Try

        ' Callers that changed only client data stop here.
        If FloodClientOnly Then Exit Sub

        'Staff
        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID"
            Else
                sSql = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID"
            End If
            sSql = sSql & " FROM Employee WHERE (  (Status IS NULL OR Status='Active')) "

            sEmpID = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
            ' One trailing comma is removed so the IN list stays valid, e.g. "'E1','E2'," becomes
            ' "'E1','E2'".
            If sEmpID.EndsWith(",") Then sEmpID = sEmpID.Substring(0, sEmpID.Length - 1)

            If chkFilters.Checked = True Then
                If sEmpID <> "" Then
                    sSql = sSql & "AND EmployeeID IN(" & sEmpID & ") "
                End If
            End If

            sSql = sSql & " ORDER BY EmployeeID;"

            oDt = gf_GetDataTable(CType(Session("CnGlobal"), OleDb.OleDbConnection), sSql, 1, 100, CType(Session("MaximumRecords"), Integer), True)
            Session("ManagerData") = oDt
            oDt.Dispose()

        Catch oErr

        End Try


        Try

            '2. PROJECT 
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql = "SELECT ProjectID  AS ID FROM Project "
            Else
                sSql = "SELECT ProjectID  AS ID   FROM Project "
            End If
            ' Unlike the client list, the project list is joined to EmployeeControl whenever
            ' employee control is not skipped, whatever the security setting or user.
            If Session("giProject_SkipEmployeeControl") = False Then
                sSql = sSql & " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                sSql = sSql & " ON Project.ProjectID = EC.ControlID "
            End If
            ' Rows whose ProjectStatus is null fail both <> tests under SQL null comparison and
            ' are left out, along with Inactive and Main projects.
            sSql = sSql & " WHERE ( ProjectStatus <> 'Inactive' AND ProjectStatus <> 'Main')"
            ' A user without the read/update/delete-all right who is not SUPERVISOR sees only
            ' projects whose EmployeeID is their own.
            If Session("AllowReadUpdateDeleteAll_Proj") = False And UCase(Session("gs_UserID")) <> "SUPERVISOR" Then
                sSql = sSql & " AND EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'"
            End If
            sSql = sSql & "  ORDER BY ProjectID;"
            oDt = gf_GetDataTable(CType(Session("CnGlobal"), OleDb.OleDbConnection), sSql, 1, 100, CType(Session("MaximumRecords"), Integer), True)
            Session("ProjPhaseData") = oDt
            oDt.Dispose()
        Catch oErr

        End Try


    End Sub
    ''' <summary>
    ''' Both dropdowns use one column for value and text and get a blank first entry. If a query
    ''' fails, the handler disposes the current table and that dropdown keeps whatever it was bound
    ''' to before.
    ''' </summary>
    Private Sub fp_TermCurrencyCombo()
        'Purpose:   To populate the ddProjectTerm and ddProjectCurrency dropdowns, TermsTable and CurrencyMultiplier table's Name, Country colums are used respectively.
        Dim sSql As String = String.Empty
        Dim oDt As DataTable = Nothing
        Dim oDr As DataRow = Nothing
        Dim oErr As Exception

        Try
            sSql = "SELECT Name FROM TermsTable;"

            ddProjectTerm.DataValueField = "Name"
            ddProjectTerm.DataTextField = "Name"
            oDt = gf_GetDataTable(CType(Session("CnGlobal"), OleDb.OleDbConnection), sSql, 1, 10, CType(Session("MaximumRecords"), Integer), True)
            oDr = oDt.NewRow()
            oDr(0) = ""
            oDt.Rows.InsertAt(oDr, 0)
            ddProjectTerm.DataSource = oDt
            ddProjectTerm.DataBind()

            sSql = "SELECT Country FROM CurrencyMultiplier;"

            ddProjectCurrency.DataValueField = "Country"
            ddProjectCurrency.DataTextField = "Country"
            oDt = gf_GetDataTable(CType(Session("CnGlobal"), OleDb.OleDbConnection), sSql, 1, 10, CType(Session("MaximumRecords"), Integer), True)
            oDr = oDt.NewRow()
            oDr(0) = ""
            oDt.Rows.InsertAt(oDr, 0)
            ddProjectCurrency.DataSource = oDt
            ddProjectCurrency.DataBind()

            oDt.Dispose()
            oDt = Nothing
            oDr = Nothing

        Catch oErr
            If oDt IsNot Nothing Then oDt.Dispose()
            oDt = Nothing
            oDr = Nothing
        Finally
            sSql = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Each dropdown is filled in its own Try block, so a failing table leaves only that dropdown
    ''' unbound. Every list starts with a blank row and shows "ID |. name" text.
    ''' </summary>
    Private Sub fp_PopulateCombos()

        'Purpose:   To populate various comboboxes, all from Parameter Setup screen.
        Dim sSql As String = ""
        Dim oDt As DataTable
        Dim oDr As DataRow
        Dim oErr As Exception
        'FeeSchedule

        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql = "SELECT FSID, FSID + ' |. ' + coalesce(FSName,'')  as myText "
            Else
                sSql = "SELECT FSID, FSID & "" |. ""  & FSName   as myText "
            End If
            sSql = sSql & " FROM FeeSchedule WHERE (status IS NULL OR status = 'Active') ORDER BY FSID;"
            oDt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSql, 0, 10, CType(Session("MaximumRecords"), Integer), True)
            oDr = oDt.NewRow()
            oDr(0) = ""
            oDt.Rows.InsertAt(oDr, 0)

            cmbFS2.DataSource = oDt
            cmbFS2.DataBind()
        Catch oErr
        End Try

        ' Runs the fee schedule query still held in sSql a second time, so cmbDFS2 lists the same
        ' fee schedules as cmbFS2.
        Try
            dt = Nothing
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSql, 0, 10, CType(Session("MaximumRecords"), Integer), True)
            oDr = dt.NewRow()
            oDr(0) = ""
            dt.Rows.InsertAt(oDr, 0)

            cmbDFS2.DataSource = dt
            cmbDFS2.DataBind()

        Catch oErr
        End Try

        'FeeScheduleExp
        Try
            sSql = String.Empty
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql = "SELECT FSExpID, FSExpID + ' |. ' + coalesce(FSName,'')  as myText "
            Else
                sSql = "SELECT FSExpID, FSExpID & "" |. ""  & FSName   as myText "
            End If
            sSql = sSql & " FROM FeeScheduleExp WHERE (status IS NULL OR status = 'Active') ORDER BY FSExpID;"

            dt = Nothing
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSql, 0, 10, CType(Session("MaximumRecords"), Integer), True)
            oDr = dt.NewRow()
            oDr(0) = ""
            dt.Rows.InsertAt(oDr, 0)

            cmbFSExp2.DataSource = dt
            cmbFSExp2.DataBind()


        Catch oErr

        End Try


        'Budget
        Try
            sSql = String.Empty
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql = "SELECT BudgetID, BudgetID + ' |. ' + coalesce(BudgetGroupDesc,'')  as myText "
            Else
                sSql = "SELECT BudgetID, BudgetID & "" |. ""  & BudgetGroupDesc   as myText "
            End If
            ' The budget dropdown takes rows with IsEstimate 0; the estimate dropdown below runs
            ' the same query with -1.
            sSql = sSql & " FROM Budget WHERE IsEstimate = 0 AND (status IS NULL OR status = 'Active') ORDER BY BudgetID;"

            dt = Nothing
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSql, 0, 10, CType(Session("MaximumRecords"), Integer), True)
            oDr = dt.NewRow()
            oDr(0) = ""
            dt.Rows.InsertAt(oDr, 0)

            cmbBudget.DataSource = dt
            cmbBudget.DataBind()


        Catch oErr

        End Try


        'Client Contact

        Try

            ' The contact list depends on Session("pClientID"), so that value must be set before
            ' this method runs; quotes in it are doubled.
            sSql = "SELECT CliConID FROM ClientContact WHERE ClientID = '" & Replace(CStr(Session("pClientID")), "'", "''") & "' ORDER BY CliConID;"
            dt = Nothing
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSql, 0, 10, CType(Session("MaximumRecords"), Integer), True)
            oDr = dt.NewRow()
            oDr(0) = ""
            dt.Rows.InsertAt(oDr, 0)

            cmbContact2.DataSource = dt
            cmbContact2.DataBind()

        Catch oErr
        End Try

        'Estimate
        Try
            sSql = String.Empty
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql = "SELECT BudgetID, BudgetID + ' |. ' + coalesce(BudgetGroupDesc,'')  as myText "
            Else
                sSql = "SELECT BudgetID, BudgetID & "" |. ""  & BudgetGroupDesc   as myText "
            End If
            sSql = sSql & " FROM Budget WHERE IsEstimate = -1 AND (status IS NULL OR status = 'Active') ORDER BY BudgetID;"
            dt = Nothing
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSql, 0, 10, CType(Session("MaximumRecords"), Integer), True)
            oDr = dt.NewRow()
            oDr(0) = ""
            dt.Rows.InsertAt(oDr, 0)

            ddlEstimate.DataSource = dt
            ddlEstimate.DataBind()

        Catch oErr
        End Try

    End Sub
    Private Sub fp_MacSettings()

    End Sub
    ''' <summary>
    ''' Calls fp_Update directly, without the edit-mode and phase-change checks that lnkSave_Click
    ''' makes.
    ''' </summary>
    Protected Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        fp_Update()

    End Sub
    Private Sub fp_GetClientSecurity(ByVal UID As String)
        'Purpose:   Check the current/logged in user's record level access on the Employee screen
        '           First create an array of 17 elements (some of these are used for colors and defaults etc)
        '           Next, if the security is turned on AND not loggedin as Supervisor, get employee's permission
        '           The results from get employee's permission are swapped off ||// to |1| and checked for any 0s.
        Dim icount As Short
        Dim iErr As Short
        ' Seventeen rights slots, indexes 0 to 16, each defaulting to 1, so rights the settings
        ' string leaves out stay allowed.
        Dim sArray(16) As Byte
        Dim sRights As String
        Dim oErr As Exception

        Try
            Session("AllowAddNew_ClientProjScreen") = True

            For iCount = 0 To sArray.Length - 1
                sArray(iCount) = CType("1", Byte)
            Next

            If Session("gb_SecurityOn") = True And _
            CType(Session("gs_UserID").ToString().ToUpper, String) <> "SUPERVISOR" Then
                sRights = gf_GetSecuritySettings(6, UID, CType(Session("cnGlobal"), OleDb.OleDbConnection), True, False)
                ' String.Replace does not rescan text it has just produced, so each pass fills
                ' only every other gap in a run of empty fields. Tracing "1|||0": pass one gives
                ' "1|1||0" and pass two gives "1|1|1|0", so three passes cover runs of up to three
                ' empty fields.
                sRights = sRights.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                ' With a leading pipe, the first and last characters are dropped, e.g. "|1|0|1|"
                ' becomes "1|0|1".
                If Left(sRights, 1) = "|" Then sRights = Mid(sRights, 2, sRights.Length - 2)
                ' Stepping by 2 reads every other character, which fits only single-digit flags
                ' between pipes; iErr counts which slot each flag fills.
                For iCount = 0 To Len(Trim(sRights)) - 1 Step 2
                    Try
                        ' Each slot is reset to 1 and then overwritten with the parsed digit, so a
                        ' non-numeric character leaves the slot at 1. Writes past slot 16 throw
                        ' and are swallowed.
                        sArray(iErr) = CType("1", Byte)
                    Catch
                    End Try
                    Try
                        sArray(iErr) = CType(sRights.Substring(iCount, 1), Byte)
                    Catch
                    End Try
                    iErr = iErr + 1
                Next

                ' The fourth flag, slot 3, alone decides whether the user may add new records from
                ' this screen.
                If sArray(3) = 0 Then Session("AllowAddNew_ClientProjScreen") = False

            End If

        Catch oErr

        End Try
    End Sub
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click

        ' In VB comparing a string with Nothing treats Nothing as empty, so a missing ProjectID
        ' and an empty one both fall through to the new-record branch.
        If CType(Request.Params("ProjectID"), String) <> Nothing _
        And CType(Request.Params("ProjectID"), String) <> "''" _
        And Session("ProjectMode") = "Edit" Then
            'اذا اجمالي العقد او الحالة اليها تغيير و لم يتم التعديل و الضغط على ابقاء
            If hdnPrjPhasesStatusChange.Value = "False" OrElse hdnContractAmountPhaseChanged.Value = "False" Then
                ' The answer holds for this save only: the next save saves.
                hdnPrjPhasesStatusChange.Value = ""
            Else
                ' fp_Update runs only while fs_isUpdate is False; afterwards both save controls
                ' follow the AllowUpdate_Proj right.
                Session("ProjectID") = lblID.Text
                If fs_isUpdate = False Then fp_Update()
                lblID.BackColor = Drawing.Color.LightGray

                cmdSave.Enabled = CType(Session("AllowUpdate_Proj"), Boolean)
                lnkSave.Enabled = CType(Session("AllowUpdate_Proj"), Boolean)
            End If

        Else
            Session("ProjectID") = lblID.Text
            ' A new project is saved with fp_SaveRecord; once lblID holds an ID the field is
            ' locked so it cannot be changed.
            fp_SaveRecord()

            If lblID.Text <> "" Then
                lblID.Enabled = False

            End If
            ' After the save, both New controls follow the AllowAddNew_Proj right.
            cmdNew.Enabled = CType(Session("AllowAddNew_Proj"), Boolean)
            lnkNew.Enabled = CType(Session("AllowAddNew_Proj"), Boolean)

        End If
        'buffer values for the multiview cookie are reset so the screen opens with the general tab
        txtBufferState.Value = "0"

    End Sub
End Class
