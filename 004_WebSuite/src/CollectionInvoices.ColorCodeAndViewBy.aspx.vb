' Runs the invoice grid of the collection reports page. It works out invoice due dates from
' payment terms. It colours grid rows and wires or disables their project journal links. It
' handles refresh, row selection and the column chooser. It sets up the view-by list and the
' From/To filter controls. These methods share the page's gridIR grid, the dtIR table kept in
' Session("Collection_dtIR"), and session values for labels, permissions, provider and connection.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports WebSuite.Connections

Partial Class CollectionInvoices
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Finds the TermID on the project (not joint) or on the client (joint), reads that term's
    ''' GraceDays from TermsTable, and adds those days to invDate. With GraceDays 45, the due date
    ''' is 45 days after invDate. An empty term gives 30 days.
    ''' </summary>
    Private Function ff_getDueDate(ByVal isJoint As Boolean, ByVal Proj As String, ByVal client As String, ByVal invDate As DateTime) As DateTime
        Dim Ok As Boolean = True
        Dim cmdJoin As New OleDbCommand
        Dim Terms As String
        Dim TermsDays As Integer
        Dim dtDueDate As DateTime
        cmdJoin.Connection = Session("cnGlobal")
        If isJoint = False Then
            cmdJoin.CommandText = "Select TermID from Project Where ProjectID=?"
            cmdJoin.Parameters.AddWithValue("ProjectID", Proj)
        ElseIf isJoint = Ok Then
            cmdJoin.CommandText = "Select TermID from Client Where ClientID=?"
            cmdJoin.Parameters.AddWithValue("ClientID", client)
        End If
        ' A DBNull TermID becomes an empty string here, which leads to the 30-day default below.
        Terms = cmdJoin.ExecuteScalar.ToString
        ' The grace-days query below has no placeholders, so the ProjectID or ClientID parameter
        ' from the first query must not stay attached.
        cmdJoin.Parameters.Clear()
        If Terms <> "" Then
            ' Jet gets the braced TermID unquoted. Other providers get the braces inside a quoted
            ' string literal.
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                cmdJoin.CommandText = "Select GraceDays from TermsTable Where TermID={" & Terms & "}"
            Else
                cmdJoin.CommandText = "Select GraceDays from TermsTable Where TermID='{" & Terms & "}'"
            End If
            TermsDays = cmdJoin.ExecuteScalar
            dtDueDate = DateAdd(DateInterval.Day, CDbl(TermsDays), Date.Parse(invDate))
        Else
            dtDueDate = DateAdd(DateInterval.Day, 30, Date.Parse(invDate))
        End If
        Return dtDueDate
    End Function
    ''' <summary>
    ''' For each grid row, finds the matching dtIR row by its Row value, colours voided and billed
    ''' rows, and sets up or disables the project journal link. The billed colour is set after the
    ''' void colour, so a row that is both voided and billed ends up with the billed colour.
    ''' </summary>
    Private Sub fp_ApplyColorCode()
        On Error Resume Next

        'Purpose:On initial Page load of invoices in Collection->Reports. 
        'At the time of posting the invoices,invoice color for the voided invoices changed in grid.
        dtIR = Session("Collection_dtIR")
        Dim lngCtr As Integer

        For lngCtr = 0 To gridIR.Items.Count - 1

            'must use dtIR to apply color code on page refresh
            'otherwise Color is LOST
            Dim drv() As DataRow = Nothing
            ' Cell 27 must hold the row's Row key as a number, because it is placed unquoted into
            ' the filter expression.
            drv = dtIR.Select("Row=" & gridIR.Items(lngCtr).Cells(27).Text)

            'To show the voided invoice color,checked the IsVoid value 
            Dim chkBoxIsVoid As CheckBox = gridIR.Items(lngCtr).FindControl("chkIsVoid")
            ' The check for Nothing lets rows without a chkIsVoid control keep their colour.
            If chkBoxIsVoid IsNot Nothing AndAlso chkBoxIsVoid.Checked Then
                gridIR.Items(lngCtr).ForeColor = gColor_DefaultGridRowTextColor
            End If

            If Session("Collection_AllowUpdate_IR") = True Then
                Dim txtInvno As TextBox = gridIR.Items(lngCtr).FindControl("txtInvoiceNo")
                Dim Invno As String = txtInvno.Text
                Dim jsProjectID As String = System.Web.HttpUtility.JavaScriptStringEncode(gridIR.Items(lngCtr).Cells(4).Text)
                ' The invoice number is URL-encoded so spaces or & don't split the query string.
                ' It is then JavaScript-encoded so quotes can't end the single-quoted window.open
                ' argument.
                Dim jsInvno As String = System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(Invno))
                CType(gridIR.Items(lngCtr).FindControl("lstProjJournal"), LinkButton).Attributes.Add("href", "javascript:var Nwnd= window.open('../Project/ProjectJournal.aspx?jProjectID=" & jsProjectID & "&jLinkID=" & jsInvno & "&JType=2','ProjectJournal','status=0,top=200,left=50,toolbar=0,width=930,height=260,scrollbars=0,resizable=0');Nwnd.focus();")
            End If

            ' Appending "" turns a DBNull TransactionInvSendBill into an empty string, so the
            ' comparison with "B" fails instead of raising an error.
            If drv IsNot Nothing AndAlso drv.Length > 0 AndAlso drv(0)("TransactionInvSendBill") & "" = "B" Then
                gridIR.Items(lngCtr).ForeColor = gColor_BilledGridRowTextColor

                ' The href set above is a custom attribute, so it is removed as well as the link
                ' being disabled. Otherwise it would still render and open the journal window.
                If Session("Collection_AllowEditingOfPostedInvoice") = False Then
                    CType(gridIR.Items(lngCtr).FindControl("lstProjJournal"), LinkButton).Enabled = False
                    CType(gridIR.Items(lngCtr).FindControl("lstProjJournal"), LinkButton).Attributes.Remove("href")

                End If
            End If
        Next


    End Sub

    ''' <summary>
    ''' The sender's NamingContainer is the DataGridItem that holds the clicked image. Its ItemIndex
    ''' becomes the grid selection before gridIR_SelectedIndexChanged is called, with that item as
    ''' sender and no event args.
    ''' </summary>
    Protected Sub chkSelect_Clicked(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim vChkbo As ImageButton
        Dim vDgItem As DataGridItem
        vChkbo = sender
        vDgItem = vChkbo.NamingContainer
        Dim vIndex = vDgItem.ItemIndex
        gridIR.SelectedIndex = CInt(vIndex)
        Me.gridIR_SelectedIndexChanged(vDgItem, Nothing)

    End Sub
    ''' <summary>
    ''' Reloads invoices through fp_RetrieveInvoices(False), the same call lnkRefresh makes.
    ''' </summary>
    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        fp_RetrieveInvoices(False)
    End Sub

    Protected Sub lnkRefresh_Click(sender As Object, e As System.EventArgs) Handles lnkRefresh.Click
        fp_RetrieveInvoices(False)
    End Sub

    ''' <summary>
    ''' Builds a pipe-separated list, with a trailing pipe, of 16 column headers: columns 0, 2–10,
    ''' 32, 33, 37–39 and 41. It passes the list to gp_OpenColumnChooser under the
    ''' "CollectionInvoices" key.
    ''' </summary>
    Protected Sub lnkColChooser_Click(sender As Object, e As System.EventArgs) Handles lnkColChooser.Click
        Dim lstString As String = ""
        lstString = Me.gridIR.Columns(0).HeaderText & "|"
        lstString = lstString & Me.gridIR.Columns(2).HeaderText & "|"
        lstString = lstString & Me.gridIR.Columns(3).HeaderText & "|"
        lstString = lstString & Me.gridIR.Columns(4).HeaderText & "|"
        lstString = lstString & Me.gridIR.Columns(5).HeaderText & "|"
        lstString = lstString & Me.gridIR.Columns(6).HeaderText & "|"
        lstString = lstString & Me.gridIR.Columns(7).HeaderText & "|"
        lstString = lstString & Me.gridIR.Columns(8).HeaderText & "|"
        lstString = lstString & Me.gridIR.Columns(9).HeaderText & "|"
        lstString = lstString & Me.gridIR.Columns(10).HeaderText & "|"
        lstString = lstString & Me.gridIR.Columns(32).HeaderText & "|"
        lstString = lstString & Me.gridIR.Columns(33).HeaderText & "|"
        lstString = lstString & Me.gridIR.Columns(37).HeaderText & "|"
        lstString = lstString & Me.gridIR.Columns(38).HeaderText & "|"
        lstString = lstString & Me.gridIR.Columns(39).HeaderText & "|"
        lstString = lstString & Me.gridIR.Columns(41).HeaderText & "|"
        gp_OpenColumnChooser(gridIR, Me.Session, Me.Page, "CollectionInvoices", String.Empty, lstString, 650)
    End Sub

    ''' <summary>
    ''' Rebuilds the From/To controls for the new grouping, then reapplies fp_setListAttributes.
    ''' </summary>
    Protected Sub cmbViewBy_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged
        fp_FillFromToCombos()
        fp_setListAttributes()
    End Sub
    ''' <summary>
    ''' ReDim items(5) gives six slots: the client and project labels, each on its own and with "
    ''' Manager" and " Group" appended. fp_FillFromToCombos matches these same strings.
    ''' </summary>
    Private Sub fp_FillViewByCombo()
        Dim items() As String
        ReDim items(5)
        items(0) = Session("Client_CustomLabel")
        items(1) = Session("gs_Project_CusLabels_0")
        items(2) = Session("Client_CustomLabel") & " Manager"
        items(3) = Session("gs_Project_CusLabels_0") & " Manager"
        items(4) = Session("Client_CustomLabel") & " Group"
        items(5) = Session("gs_Project_CusLabels_0") & " Group"
        cmbViewBy.DataSource = items
        cmbViewBy.DataBind()

    End Sub
    ''' <summary>
    ''' On first load, the view-by list is filled before SelectedItem is read, because an empty list
    ''' has no SelectedItem.
    ''' </summary>
    Private Sub fp_FillFromToCombos()

        Try
            If Not IsPostBack Then
                fp_FillViewByCombo()
            End If
            Dim dtCombo As New DataTable
            Dim dtLoc As New DataTable
            Dim strType As String = cmbViewBy.SelectedItem.Text
            cmbFrom.DataValueField = "ID"
            cmbFrom.DataTextField = "ID"
            cmbTo.DataValueField = "ID"
            cmbTo.DataTextField = "ID"
            ' Plain client and project lists pass False here. Every manager and group case passes
            ' True.
            Dim User = False
            ' Cases are tested in order. If both custom labels are equal, the client case always
            ' wins.
            Select Case strType
                Case Session("Client_CustomLabel")
                    dtCombo = ff_Build_ddTables("Client", User, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"))
                Case Session("gs_Project_CusLabels_0")
                    dtCombo = ff_Build_ddTables("Project", User, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"))
                Case Session("gs_Project_CusLabels_0") & " Manager"
                    dtCombo = ff_Build_ddTables("Project Manager", True, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"))
                Case Session("Client_CustomLabel") & " Manager"
                    dtCombo = ff_Build_ddTables("Client Manager", True, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"))
                Case Session("Client_CustomLabel") & " Group"
                    dtCombo = ff_Build_ddTables("Client Group", True, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"))
                Case Session("gs_Project_CusLabels_0") & " Group"
                    dtCombo = ff_Build_ddTables("Project Group", True, UCase(Session("gs_UserID")), Session("MaximumRecords"), UCase(Session("gs_DataProvider")), Session("cnGlobal"))
            End Select
            ' Whatever was chosen, the From/To entry falls back to text boxes with list images.
            ' The combos are hidden and emptied, and focus goes to txtFrom.
            txtTo.Visible = True
            txtFrom.Visible = True
            cmbFrom.Visible = False
            cmbTo.Visible = False
            imgListFrom.Visible = True
            imgListTo.Visible = True
            cmbFrom.Items.Clear()
            cmbTo.Items.Clear()
            cmbFrom.SelectedIndex = -1
            cmbTo.SelectedIndex = -1
            txtFrom.Focus()
        Catch ex As Exception
        End Try


    End Sub
End Class
