' Runs a message-compose page. On first load it works out the user's read, send and delete
' permissions, enforces them, and fills the recipient grid, the group list and the action list. It
' can also pre-fill the text and recipients for a reply, a forward or a list supplied by the
' calling page. Recipients come either from ticked grid rows or from one employee group.
' Attachments are uploaded in a pop-up against a temporary GUID kept in view state. Sending writes
' one message row per recipient, copies the temporary attachment rows to each new message, then
' deletes the temporary rows and clears the GUID.
Option Explicit On

Imports System.Data
Imports System.Data.OleDb
Imports System.Text
Imports System.Web
Imports System.Web.UI.WebControls

Partial Class Message_MessageCompose
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The session check runs first, so an expired session ends the response before any control is
    ''' touched. The first-load calls must keep their order: permissions are set before they are
    ''' enforced, and the grid is bound before the reply and caller steps search its rows.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Check if Session is expired
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            'Calling Session Time Out Procedure
            Call mdlGProc.gp_DisplaySessionTimeOutMessage()
            Response.Write(mdlGProc.gs_SessionExpireMessage)
            ' Response.End stops the page here, so none of the setup below runs for an expired
            ' session.
            Response.End()
        End If

        ' Setup runs only on first load, so a postback does not rebind the grid or reset the typed
        ' text.
        If Not Page.IsPostBack Then
            'Create the ID for the TempID, to be used in link file.
            Me.ViewState("Temp_MessageID") = System.Guid.NewGuid()

            ' Fills the session permission flags that fp_ImplementSecurities reads next.
            Call fp_getUserSecurityMessage()

            Call fp_ImplementSecurities()

            ' Must come before the reply and caller steps, because both look up rows in the bound
            ' grid.
            Call fp_FillDropDown()
            ' ComposeType selects reply or forward pre-filling; any other value leaves the text
            ' empty.
            If Request.Item("ComposeType") <> Nothing Then
                Call fp_SetForwardReplySetting()
            End If
            ' CalledFrm shows that another page opened this one. Only then are the close controls
            ' shown and the session's submitter list applied, and the close handlers use the same
            ' value to pick the return screen.
            If Request.Params("CalledFrm") <> Nothing Then
                cmdClose.Visible = True
                lnkClose.Visible = True
                Call fp_SelectMultipleEmployee()
            Else
                lnkClose.Visible = False
                cmdClose.Visible = False
            End If

            icon_compose.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Switches to group mode by disabling the employee picker and enabling the group list. The
    ''' handler ignores the unchecked event, so the opposite radio's handler sets the other state.
    ''' </summary>
    Protected Sub radioEmployeeGroup_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radioEmployeeGroup.CheckedChanged
        If radioEmployeeGroup.Checked Then
            txtEmployeeIDS.Enabled = False
            Image1.Enabled = False
            ddEmployeeGroup.Enabled = True
        End If
    End Sub


    ''' <summary>
    ''' Switching back to employee mode rebuilds the grid rows from a fresh query, using the same
    ''' rules as fp_FillDropDown, and re-enables the picker.
    ''' </summary>
    Protected Sub radioEmployee_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radioEmployee.CheckedChanged
        Dim dtTemp As DataTable = Nothing
        Dim drTemp As DataRow = Nothing
        Dim lsSQL As String = ""
        If radioEmployee.Checked Then
            ' In HOST mode every active employee is listed. Otherwise the list holds active
            ' BQUser=0 employees with a WebUsers product ID starting with WS, plus every active
            ' BQUser=-1 employee, with the UNION removing duplicates.
            If Session("Mode") = "HOST" Then
                lsSQL = "SELECT Employee.EmployeeID " & _
                " FROM Employee " & _
                " WHERE Employee.Status='Active' ORDER BY Employee.EmployeeID;"
                dtTemp = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), _
                lsSQL, 1, 30, CInt(Session("MaximumRecords")), True)
                drTemp = dtTemp.NewRow()
            Else
                lsSQL = "SELECT Employee.EmployeeID " & _
                " FROM Employee " & _
                " INNER JOIN (SELECT DISTINCT (EmployeeID) FROM WebUsers WHERE ProductID LIKE 'WS%') WebUsers " & _
                " ON Employee.EmployeeID = WebUsers.EmployeeID " & _
                " WHERE Employee.Status='Active' AND Employee.BQUser=0 " & _
                " UNION SELECT Employee.EmployeeID " & _
                " FROM Employee " & _
                " WHERE Employee.Status='Active' AND Employee.BQUser=-1 ORDER BY Employee.EmployeeID;"
                dtTemp = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), _
                lsSQL, 1, 30, CInt(Session("MaximumRecords")), True)
                drTemp = dtTemp.NewRow()
                ' Inserting at index 0 puts SUPERVISOR above the sorted IDs.
                drTemp(0) = "SUPERVISOR"
                dtTemp.Rows.InsertAt(drTemp, 0)
            End If
            gridEmployee.DataSource = dtTemp
            gridEmployee.DataBind()
            txtEmployeeIDS.Enabled = True
            Image1.Enabled = True
            ddEmployeeGroup.Enabled = False
        End If
    End Sub


    Protected Sub cmdSend_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSend.Click
        ff_SendMessage()
    End Sub

    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' CalledFrm is upper-cased, so "po" and "PO" both match. An unlisted value writes nothing
        ' and the page stays where it is; a listed one writes a script that moves the parent frame
        ' back to the calling screen.
        Dim CalledFrm As String = Request.Params("CalledFrm").ToUpper
        'if called from PurchaseOrder.aspx
        If CalledFrm = "PO" Then
            Response.Write("<SCRIPT LANGUAGE=JAVASCRIPT>javascript:parent.location.href='../wbFrmMain.aspx?pageLink=PurchaseOrder/PurchaseOrder.aspx&currentTabStrip=ts_accounting&pagetitle=Purchase Order&currentBtn=btnaccounting&currentTabButton=tab_purchaseorder';</SCRIPT>")
            'if called from VendorBill.aspx
        ElseIf CalledFrm = "VB" Then
            Response.Write("<SCRIPT LANGUAGE=JAVASCRIPT>javascript:parent.location.href='../wbFrmMain.aspx?pageLink=VendorBills/frmVendorBills.aspx&currentTabStrip=ts_accounting&pagetitle=Vendor Bill&currentBtn=btnaccounting&currentTabButton=tab_vendorbill';</SCRIPT>")
        ElseIf CalledFrm = "PTOREVIEW" Then
            Response.Write("<SCRIPT LANGUAGE=JAVASCRIPT>javascript:parent.location.href='../wbFrmMain.aspx?pageLink=PTO/PTOReview.aspx&currentTabStrip=ts_time&pagetitle=PTO Review&currentBtn=btntime&currentTabButton=tab_ptoreview';</SCRIPT>")
        End If
    End Sub

    ''' <summary>
    ''' Same body as cmdClose_Click; the two must be changed together so the link and image variants
    ''' behave alike.
    ''' </summary>
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Dim CalledFrm As String = Request.Params("CalledFrm").ToUpper
        'if called from PurchaseOrder.aspx
        If CalledFrm = "PO" Then
            Response.Write("<SCRIPT LANGUAGE=JAVASCRIPT>javascript:parent.location.href='../wbFrmMain.aspx?pageLink=PurchaseOrder/PurchaseOrder.aspx&currentTabStrip=ts_accounting&pagetitle=Purchase Order&currentBtn=btnaccounting&currentTabButton=tab_purchaseorder';</SCRIPT>")
            'if called from VendorBill.aspx
        ElseIf CalledFrm = "VB" Then
            Response.Write("<SCRIPT LANGUAGE=JAVASCRIPT>javascript:parent.location.href='../wbFrmMain.aspx?pageLink=VendorBills/frmVendorBills.aspx&currentTabStrip=ts_accounting&pagetitle=Vendor Bill&currentBtn=btnaccounting&currentTabButton=tab_vendorbill';</SCRIPT>")
        ElseIf CalledFrm = "PTOREVIEW" Then
            Response.Write("<SCRIPT LANGUAGE=JAVASCRIPT>javascript:parent.location.href='../wbFrmMain.aspx?pageLink=PTO/PTOReview.aspx&currentTabStrip=ts_time&pagetitle=PTO Review&currentBtn=btntime&currentTabButton=tab_ptoreview';</SCRIPT>")
        End If
    End Sub

    Protected Sub lnkSend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSend.Click
        ff_SendMessage()
    End Sub
    ''' <summary>
    ''' Added on every render, so the client cleanup runs each time the message box loses focus.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        txtMessage.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this);")
    End Sub
    ''' <summary>
    ''' Reuses the image handler, which never reads its arguments, so Nothing is passed.
    ''' </summary>
    Protected Sub lnkLinkFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkLinkFile.Click
        cmdLinkFile_Click(Nothing, Nothing)
    End Sub
    Protected Sub cmdLinkFile_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdLinkFile.Click
        ' ff_SendMessage clears the GUID after a send, so a new one is created here if needed.
        ' FileAttach stores uploads against this ID with type 16, and ff_SendMessage later looks
        ' up LinkedFiles by the same ID and type.
        If Me.ViewState("Temp_MessageID") Is Nothing Then
            Me.ViewState("Temp_MessageID") = System.Guid.NewGuid()
        End If
        Dim ls_window As String = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & Me.ViewState("Temp_MessageID").ToString
        ls_window &= "&Type=" & CStr(16) & "'"
        If Me.ViewState("Temp_MessageID").ToString <> "" Then 'If the ID has been assigned.
            ' Registering under the key MyWin means the pop-up script is added only once per
            ' request, however often this runs.
            ClientScript.RegisterClientScriptBlock(GetType(Message_MessageCompose), "MyWin", ls_window + ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus();</script>")
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the recipient grid, resets the picker text and hidden count, and refills the group
    ''' list, the unread count on the inbox link and the action list. It is called on first load and
    ''' again after each send that reaches the insert step, which is what clears the ticked
    ''' recipients.
    ''' </summary>
    Private Sub fp_FillDropDown()
        Dim dtTemp As DataTable = Nothing
        Dim drTemp As DataRow = Nothing

        Try
            Dim lsSQL As String = ""
            If Session("Mode") = "HOST" Then
                lsSQL = "SELECT Employee.EmployeeID " & _
                " FROM Employee " & _
                " WHERE Employee.Status='Active' ORDER BY Employee.EmployeeID;"
                dtTemp = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), _
                lsSQL, 1, 30, CInt(Session("MaximumRecords")), True)
                drTemp = dtTemp.NewRow()
            Else
                lsSQL = "SELECT Employee.EmployeeID " & _
                " FROM Employee INNER JOIN (SELECT DISTINCT (EmployeeID) FROM WebUsers WHERE ProductID LIKE 'WS%') WebUsers " & _
                " ON Employee.EmployeeID = WebUsers.EmployeeID " & _
                " WHERE Employee.Status='Active' AND Employee.BQUser=0 " & _
                " UNION SELECT Employee.EmployeeID " & _
                " FROM Employee " & _
                " WHERE Employee.Status='Active' AND Employee.BQUser=-1 ORDER BY Employee.EmployeeID;"
                dtTemp = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), _
                lsSQL, 1, 30, CInt(Session("MaximumRecords")), True)
                drTemp = dtTemp.NewRow()
                drTemp(0) = "SUPERVISOR"
                dtTemp.Rows.InsertAt(drTemp, 0)
            End If
            gridEmployee.DataSource = dtTemp
            gridEmployee.DataBind()
            ' Resets the picker summary and the hidden counter to the state of zero ticked rows.
            txtEmployeeIDS.Text = "Select recipient(s)"
            CountHiddenField.Value = CStr(0)

            ' Lists only groups whose isInactive is not -1. Both value and text are EGID, so
            ' ddEmployeeGroup.Text yields the EGID that ff_SendMessage's group query binds.
            dtTemp = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), _
                                    "SELECT EmployeeGroup.EGID,EmployeeGroup.EGName FROM EmployeeGroup WHERE isInactive<>-1 ORDER BY EmployeeGroup.EGID;", _
                                    1, 30, CInt(Session("MaximumRecords")), True)
            ddEmployeeGroup.DataValueField = "EGID"
            ddEmployeeGroup.DataTextField = "EGID"
            ddEmployeeGroup.DataSource = dtTemp
            ddEmployeeGroup.DataBind()

            Dim OleResult As Object
            ' Counts messages to the current user with MessageReaded 0 and DeleteStatus other than
            ' 2.
            OleResult = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM MessageTable " & _
                                            "WHERE MessageTo='" & Session("gs_UserID") & "' AND MessageReaded=0 AND DeleteStatus <> 2;", _
                                            CType(Session("cnGlobal"), OleDbConnection))

            ' The count is shown in brackets only when non-zero: 3 unread gives "Inbox (3)", while
            ' 0 gives "Inbox".
            lnkInbox.Text = "Inbox" & IIf(OleResult = "" Or OleResult = 0, "", " (" & OleResult & ")")

            ' Item positions matter because ff_SendMessage saves SelectedIndex as MessageAction;
            ' reordering or inserting items changes what an index means. Index 6 selects "Logs in"
            ' by default.
            ddDiplayOption.Items.Clear()
            ddDiplayOption.Items.Add("Does Billing")
            ddDiplayOption.Items.Add("Uses Payment Screen")
            ddDiplayOption.Items.Add("Runs Reports")
            ddDiplayOption.Items.Add("Records Time")
            ddDiplayOption.Items.Add("Records Expenses")
            ddDiplayOption.Items.Add("Opens Any Master Record")
            ddDiplayOption.Items.Add("Logs in")
            ddDiplayOption.Items.Add("Uses " & Session("VNDRCustonLabel") & " Bill Screen")
            ddDiplayOption.Items.Add("Uses " & Session("PurchaseOrder_CustomLabel") & " Screen")
            ddDiplayOption.SelectedIndex = 6

            ' The two extra items are appended at indexes 9 and 10, so the earlier indexes keep
            ' their meaning.
            If TimeLockRegLic.gvi_NumOfPaidUsers >= 5 Then
                ddDiplayOption.Items.Add("Opens Reviewer Screen")
                ddDiplayOption.Items.Add("Uses Personal Time Off")
            End If

        Catch ex As Exception
            ' Any failure shows one alert, and the grid and lists may be left partly filled.
            Response.Write("<script language=javascript>alert('Unable to load the recipient lists.');</script>")
        Finally
            If dtTemp IsNot Nothing Then
                dtTemp.Dispose()
            End If
            drTemp = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Ticks each grid row whose second-cell ID matches, ignoring case, an entry in the
    ''' comma-separated session value pSubmittedBy. The value is then cleared so it applies only
    ''' once. For example, "a,B,a" against rows A and B ticks both and shows "2 Selected", since a
    ''' row that is already ticked is not counted again. Entries are compared untrimmed, while the
    ''' cell text is trimmed.
    ''' </summary>
    Private Sub fp_SelectMultipleEmployee()
        If Session("pSubmittedBy") <> Nothing Then
            Dim lsSubmittedBy() As String
            Dim lintIndex As Integer
            Dim lintIndex2 As Integer
            Dim lintCount As Integer = 0
            lsSubmittedBy = Split(CType(Session("pSubmittedBy"), String), ",")
            For lintIndex = 0 To lsSubmittedBy.Length - 1
                For lintIndex2 = 0 To gridEmployee.Items.Count - 1
                    If gridEmployee.Items(lintIndex2).Cells(1).Text.Trim.ToUpper = lsSubmittedBy(lintIndex).ToUpper Then
                        If Not CType(gridEmployee.Items(lintIndex2).Cells(1).FindControl("chkSelect"), CheckBox).Checked Then
                            lintCount += 1
                        End If
                        CType(gridEmployee.Items(lintIndex2).Cells(1).FindControl("chkSelect"), CheckBox).Checked = True
                        Exit For
                    End If
                Next
            Next
            ' With no matches, the picker keeps the "Select recipient(s)" text set by
            ' fp_FillDropDown.
            If lintCount <> 0 Then
                txtEmployeeIDS.Text = lintCount & " Selected"
            End If
            Session("pSubmittedBy") = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Puts three blank lines, an "Fw:" or "Re:" header and a dashed rule above the original text
    ''' posted in txtMessage. Reply also ticks the first grid row matching the posted txtFromID,
    ''' ignoring case; Forward ticks nobody.
    ''' </summary>
    Private Sub fp_SetForwardReplySetting()
        Dim Index As Integer
        If Request.Item("ComposeType").ToUpper = "FORWARD" Then
            txtMessage.Text = Environment.NewLine & Environment.NewLine & Environment.NewLine & "Fw:" & Environment.NewLine & "-------------------------------------" & Environment.NewLine & _
                                    Request.Form.Item("txtMessage")
        ElseIf Request.Item("ComposeType").ToUpper = "REPLY" Then
            txtMessage.Text = Environment.NewLine & Environment.NewLine & Environment.NewLine & "Re:" & Environment.NewLine & "-------------------------------------" & Environment.NewLine & _
                                    Request.Form.Item("txtMessage")
            For Index = 0 To gridEmployee.Items.Count - 1
                If gridEmployee.Items(Index).Cells(1).Text.Trim.ToUpper = Request.Form("txtFromID").ToUpper Then
                    CType(gridEmployee.Items(Index).Cells(1).FindControl("chkSelect"), CheckBox).Checked = True
                    ' Reply ticks exactly one row, so the summary is set directly; if nothing
                    ' matches, the text is left as it was.
                    txtEmployeeIDS.Text = "1 Selected"
                    Exit For
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Returns True only after the message rows are saved. It collects recipient IDs into a
    ''' comma-terminated list, either from ticked rows or from the group query. It then drops the
    ''' last comma and splits the list, inserts one MessageTable row per ID, copies any attachments,
    ''' deletes the temporary attachment rows and rebinds the page lists. An empty recipient list
    ''' falls through and returns False.
    ''' </summary>
    Private Function ff_SendMessage() As Boolean
        Dim objSBToID As New StringBuilder
        Dim lsToID As String = ""
        Dim blnHR As Boolean = False
        ' Send permission is checked again on the server, not only through the disabled buttons.
        If Session("giMS_AllowSend") = False Then
            Return False
        End If
        ' Whitespace-only text counts as blank.
        If txtMessage.Text.Trim = "" Then
            Response.Write("<script language=javascript>alert('Cannot send a blank message');</script>")
            Return False
        End If

        ' In grid mode each ticked row adds its trimmed second-cell text and a comma; rows A and C
        ' ticked give "A,C,".
        If radioEmployee.Checked = True Then 'Select by Employee option

            Dim i As Integer
            Dim lintCount As Integer = 0
            For i = 0 To gridEmployee.Items.Count - 1
                If CType(gridEmployee.Items(i).Cells(1).FindControl("chkSelect"), CheckBox).Checked Then
                    objSBToID.Append(gridEmployee.Items(i).Cells(1).Text.Trim)
                    objSBToID.Append(",")
                    lintCount = lintCount + 1
                End If
            Next
            If lintCount < 1 Then
                Response.Write("<script language=javascript>alert('Please select a Recipient from the drop down');</script>")
                Return False
            End If
            ' blnHR controls the success notice; in grid mode it is set once at least one row is
            ' ticked.
            blnHR = True

        Else 'Select by Department
            ' Group members are the group's WebUsers with a WS product ID, plus its BQUser=-1
            ' employees. OLE DB binds ? markers by position, so the same EGID is added twice, in
            ' order.
            If ddEmployeeGroup.Text.Trim = "" Then
                Response.Write("<script language=javascript>alert('Please select the Recipient Group from the drop down');</script>")
                Return False
            End If
            Dim rdrEmpGrp As OleDbDataReader = Nothing
            Dim oCmd As OleDbCommand = Nothing
            Dim lsSQL As String = ""
            lsSQL = "SELECT WebUsers.EmployeeID " & _
            "FROM WebUsers INNER JOIN (EmployeeGroup INNER JOIN EmployeeGroupDetail " & _
            "ON EmployeeGroup.EGID = EmployeeGroupDetail.EGID) " & _
            "ON WebUsers.EmployeeID = EmployeeGroupDetail.EmployeeID " & _
            "WHERE WebUsers.ProductID LIKE 'WS%' AND EmployeeGroup.EGID=? "
            lsSQL = lsSQL + "UNION SELECT Employee.EmployeeID " & _
            "FROM Employee INNER JOIN (EmployeeGroup INNER JOIN EmployeeGroupDetail " & _
            "ON EmployeeGroup.EGID = EmployeeGroupDetail.EGID) " & _
            "ON Employee.EmployeeID = EmployeeGroupDetail.EmployeeID " & _
            "WHERE EmployeeGroup.EGID=? AND Employee.BQUser=-1;"

            oCmd = New OleDbCommand(lsSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            oCmd.Parameters.AddWithValue("@EGID1", ddEmployeeGroup.Text.Trim)
            oCmd.Parameters.AddWithValue("@EGID2", ddEmployeeGroup.Text.Trim)
            rdrEmpGrp = oCmd.ExecuteReader()
            ' An empty group leaves blnHR False and the list empty, so no rows are written and no
            ' notice is shown.
            blnHR = rdrEmpGrp.HasRows
            While rdrEmpGrp.Read
                objSBToID.Append(rdrEmpGrp("EmployeeID"))
                objSBToID.Append(",")
            End While
            rdrEmpGrp.Close()
            oCmd.Dispose()
        End If

        lsToID = objSBToID.ToString
        Dim arrTo As String()
        If lsToID.Trim <> "" Then
            ' Cutting at the last comma turns "A,C," into "A,C", which splits into two IDs.
            lsToID = lsToID.Substring(0, lsToID.LastIndexOf(","))
            arrTo = lsToID.Split(CChar(","))
            If arrTo.Length > 0 Then
                ' WHERE 1=2 returns no rows but loads the table schema, which lets the builder
                ' generate the insert for rows added to dtMessage.
                Dim dadMessage As New OleDbDataAdapter("SELECT * FROM MessageTable WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                Dim cbMessage As New OleDbCommandBuilder(dadMessage)
                Dim dtMessage As New DataTable
                dadMessage.Fill(dtMessage)

                ' A GUID is made even when nothing is attached, so the lookup below always has an
                ' ID to query.
                If Me.ViewState("Temp_MessageID") Is Nothing Then
                    Me.ViewState("Temp_MessageID") = System.Guid.NewGuid()
                End If
                ' Loads the temporary attachment rows stored under the GUID with entry type 16.
                ' The builder's insert command is set explicitly for the copies added later.
                Dim dadLinkedFiles As OleDbDataAdapter = New OleDbDataAdapter("SELECT * FROM LinkedFiles WHERE EntryType = " & _
                                                                            16 & " AND LinkedRecordID = " & gf_AppendSQLInsertString(Me.ViewState("Temp_MessageID").ToString, "GUID", CStr(Session("gs_DataProvider"))) & ";", _
                                                                            CType(Session("cnGlobal"), OleDbConnection))
                Dim cbLinkedFiles As OleDbCommandBuilder = New OleDbCommandBuilder(dadLinkedFiles)
                dadLinkedFiles.InsertCommand = cbLinkedFiles.GetInsertCommand
                Dim dsLinkedFiles As New DataSet
                dadLinkedFiles.Fill(dsLinkedFiles)
                ' The filter matches the braced form "{guid}", the same form written into the
                ' copies below.
                Dim drLinkedFiles() As DataRow = dsLinkedFiles.Tables(0).Select("LinkedRecordID = '{" & Me.ViewState("Temp_MessageID").ToString & "}'")

                Dim drNewMessage As DataRow
                Dim drNewLinkedFiles As DataRow
                Dim drLinkedFile As DataRow
                Try
                    ' Each recipient gets its own row with a new MessageID. MessageDate and
                    ' LastUpdated hold the current local time converted to UTC.
                    For lintIndex As Integer = 0 To arrTo.Length - 1 'For each toIDs
                        'Insert a new MessageTable record for this user
                        drNewMessage = dtMessage.NewRow
                        drNewMessage("MessageID") = System.Guid.NewGuid
                        drNewMessage("MessageDate") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                        drNewMessage("MessageFrom") = Session("gs_UserID") 'Current userID
                        drNewMessage("MessageTo") = arrTo(lintIndex)
                        ' MessageAction stores the action list's index, not its text.
                        drNewMessage("MessageAction") = ddDiplayOption.SelectedIndex
                        drNewMessage("MessageReaded") = 0
                        drNewMessage("Message") = txtMessage.Text
                        drNewMessage("DeleteStatus") = 0
                        drNewMessage("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                        'If there are linkedfile for this ID, then update the LinkedFile record
                        If Not drLinkedFiles Is Nothing And drLinkedFiles.Length > 0 Then
                            drNewMessage("HasLinkedFiles") = -1
                        End If
                        dtMessage.Rows.Add(drNewMessage)

                        'If there are linkedfile for this ID, then update the LinkedFile record
                        If Not drLinkedFiles Is Nothing And drLinkedFiles.Length > 0 Then
                            ' Each attachment row is duplicated for this message with a new
                            ' LinkedFileID and a braced LinkedRecordID holding the MessageID. For
                            ' example, 2 files and 3 recipients add 6 rows.
                            For Each drLinkedFile In drLinkedFiles
                                drNewLinkedFiles = dsLinkedFiles.Tables(0).NewRow
                                drNewLinkedFiles.ItemArray = drLinkedFile.ItemArray
                                drNewLinkedFiles("LinkedFileID") = System.Guid.NewGuid
                                drNewLinkedFiles("LinkedRecordID") = "{" & drNewMessage("MessageID").ToString & "}"
                                dsLinkedFiles.Tables(0).Rows.Add(drNewLinkedFiles)
                            Next
                        End If
                    Next
                    ' All message rows are inserted in one Update after the loop. The attachment
                    ' copies are saved only if that succeeds, since an exception skips to Catch.
                    dadMessage.Update(dtMessage)

                    If Not drLinkedFiles Is Nothing And drLinkedFiles.Length > 0 Then
                        dadLinkedFiles.Update(dsLinkedFiles.Tables(0))
                    End If

                    If Not Me.ViewState("Temp_MessageID") Is Nothing Then
                        ' The temporary rows under the GUID are then deleted; the copies remain
                        ' because they carry message IDs.
                        gf_ExecuteQuery(CType(Session("CnGlobal"), OleDbConnection), "DELETE FROM LinkedFiles WHERE EntryType = " & _
                                     16 & " AND LinkedRecordID =" & gf_AppendSQLInsertString(Me.ViewState("Temp_MessageID").ToString, "GUID", CStr(Session("gs_DataProvider"))) & ";")
                    End If
                    ' Clearing the GUID makes the next attach or send create a new one.
                    Me.ViewState("Temp_MessageID") = Nothing

                    If blnHR = True Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Message_MessageCompose), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Message sent successfully.'); </script>")
                    End If

                    txtMessage.Text = ""
                    Return True
                Catch ex As Exception
                    ' Any error from here on returns False. Rows already written by an earlier
                    ' Update are not undone.
                    Response.Write("<script language=javascript>alert('Unable to send the message.');</script>")
                    Return False
                Finally
                    dadMessage.Dispose()
                    dtMessage.Dispose()
                    cbMessage.Dispose()

                    dadLinkedFiles.Dispose()
                    dsLinkedFiles.Dispose()

                    ' The lists are rebuilt whether or not sending succeeded, which clears ticked
                    ' recipients and refreshes the inbox count.
                    fp_FillDropDown()
                End Try
            End If
        End If
    End Function


    ''' <summary>
    ''' Depends on fp_getUserSecurityMessage having set the flags. Without read permission the page
    ''' ends with the permission message; without send permission both send controls are disabled.
    ''' </summary>
    Private Sub fp_ImplementSecurities()
        If Session("giMS_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(mdlGProc.gs_SecurityPermissionMessage)
            Response.End()
        End If

        If Session("giMS_AllowSend") = False Then
            cmdSend.Enabled = False
            lnkSend.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Sets the read, send and delete flags to True, then clears each flag whose digit in the
    ''' settings string fetched with 37 is 0. Flags are cleared only when security is on and the
    ''' user is not SUPERVISOR. Nothing is returned, so callers get False.
    ''' </summary>
    Private Function fp_getUserSecurityMessage() As Boolean
        Dim lsChar As Short
        Dim lsSecurityMessage As String
        Dim lsField As Short
        Dim lbytSecurity(3) As Byte

        'Initialize Security setting passed from login and SQLin global variables.
        Session.Item("giMS_AllowRead") = True
        Session.Item("giMS_AllowSend") = True
        Session.Item("giMS_AllowDelete") = True

        'default to true until define from SQL 
        For lsChar = 0 To 3
            ' Every position defaults to 1, so a missing or unreadable digit counts as allowed.
            lbytSecurity(lsChar) = CByte("1")
        Next lsChar

        lsSecurityMessage = gf_GetSecuritySettings(37, CStr(Session.Item("gs_UserID")), CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), True, False)
        ' Empty fields between pipes become 1. One pass skips every other adjacent empty, so the
        ' replace is repeated: "0|||0" becomes "0|1||0", then "0|1|1|0".
        lsSecurityMessage = lsSecurityMessage.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' Reads every other character, which assumes single-character fields separated by one
        ' pipe: "1|0|1" gives 1, 0, 1 from positions 0, 2 and 4. A non-digit, or any field past
        ' the fourth, fails inside the Try and keeps its default.
        For lsChar = 0 To CShort(Len(Trim(lsSecurityMessage)) - 1) Step 2
            Try
                lbytSecurity(lsField) = CByte(lsSecurityMessage.Substring(lsChar, 1))
            Catch ex As Exception

            End Try
            lsField = CShort(lsField + 1)
        Next lsChar

        ' Only the first three positions are applied, in the order read, send, delete.
        If Session.Item("gb_SecurityOn") = True And Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then

            If lbytSecurity(0) = 0 Then
                Session.Item("giMS_AllowRead") = False
            End If

            If lbytSecurity(1) = 0 Then
                Session.Item("giMS_AllowSend") = False
            End If

            If lbytSecurity(2) = 0 Then
                Session.Item("giMS_AllowDelete") = False
            End If

        End If

    End Function
End Class
