' Turns a named reporting period into from/to date text, sorts the invoice review grid, and opens
' report or file-attachment windows for the selected grid row. Sorting rebuilds a view over a
' DataTable kept in session under "Collection_dtIR", so that table must be stored before a sort is
' clicked. The last sort column and direction are also kept in session, so repeated clicks on one
' column flip the direction. Each image button forwards to its matching link handler, so both
' controls run the same code.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic

Partial Public Class CollectionInvoices
    Inherits System.Web.UI.Page

#Region " Windows Form Designer generated code "

#End Region

#Region " Form Event Handlers "

    ''' <summary>
    ''' Works out start and end dates for the period chosen in ddPTOPeriod, then writes both back
    ''' through gf_ConvertDateToString; ALL writes its text boxes directly and skips that final
    ''' write.
    ''' </summary>
    Private Sub fp_FillDateTextBox()
        Dim ldtFromDate As Date
        Dim ldtToDate As Date
        Dim liNumDays As Integer
        Select Case ddPTOPeriod.SelectedValue.ToString.ToUpper
            Case "ALL"
                txtDateFrom1.Text = gf_ConvertDateToString("1", "1", "1970")
                txtDateTo1.Text = gf_ConvertDateToString("1", "1", CStr(Today.Year + 1))
            Case "AS OF"
                ' AS OF starts at 1 Jan 1970 like ALL, but ends at the typed To date, or today
                ' when that box is empty.
                ldtFromDate = gf_ConvertDateToString("1", "1", "1970")   'like All
                If txtDateTo1.Text = "" Then     'if AS OF, then set a date by default(not all)
                    ldtToDate = Now.ToShortDateString
                Else
                    ldtToDate = txtDateTo1.Text
                End If
            Case "THIS MONTH"
                ldtFromDate = Now.ToString
                ldtToDate = Now.ToString
                ' Subtracting the day of month minus one lands on the 1st: on 17 March liNumDays
                ' is 16, giving 1 March; then adding a month and taking a day off gives 31 March.
                liNumDays = Val(DatePart(DateInterval.Day, ldtFromDate)) - 1
                ldtFromDate = DateAdd(DateInterval.Day, -1 * liNumDays, ldtFromDate)

                ldtToDate = DateAdd(DateInterval.Month, 1, ldtFromDate)
                ldtToDate = DateAdd(DateInterval.Day, -1, ldtToDate)

            Case "LAST MONTH"
                ' Same month-start arithmetic applied one month back; from 31 March, DateAdd
                ' clamps to the last day of February, so the range is 1 Feb to 28 or 29 Feb.
                ldtFromDate = DateAdd(DateInterval.Month, -1, Now).ToString
                ldtToDate = DateAdd(DateInterval.Month, -1, Now).ToString
                liNumDays = Val(DatePart(DateInterval.Day, ldtFromDate)) - 1
                ldtFromDate = DateAdd(DateInterval.Day, -1 * liNumDays, ldtFromDate)

                ldtToDate = DateAdd(DateInterval.Month, 1, ldtFromDate)
                ldtToDate = DateAdd(DateInterval.Day, -1, ldtToDate)

            Case "AS OF LAST MONTH"
                ldtFromDate = gf_ConvertDateToString("1", "1", "1970")
                ldtToDate = DateAdd(DateInterval.Month, -1, Now).ToString
                ' Only the end date moves, to the last day of the previous month, while the start
                ' stays at 1970.
                liNumDays = Val(DatePart(DateInterval.Day, ldtToDate)) - 1
                ldtToDate = DateAdd(DateInterval.Day, -1 * liNumDays, ldtToDate)

                ldtToDate = DateAdd(DateInterval.Month, 1, ldtToDate)
                ldtToDate = DateAdd(DateInterval.Day, -1, ldtToDate)

            Case "THIS YEAR TO DATE"
                ' Going back DayOfYear minus one days reaches 1 January; on day 45 (14 Feb) that
                ' is 44 days back.
                ldtFromDate = DateAdd(DateInterval.Day, -Today.DayOfYear + 1, Today)
                ldtToDate = Now.ToShortDateString

            Case "THIS YEAR"
                ldtFromDate = DateAdd(DateInterval.Day, -Today.DayOfYear + 1, Today)
                ' 1 January plus 12 months, minus one day, gives 31 December.
                ldtToDate = DateAdd(DateInterval.Month, 12, ldtFromDate)
                ldtToDate = DateAdd(DateInterval.Day, -1, ldtToDate)

            Case "THIS FISCAL YEAR TO DATE"
                ' Fiscal periods start from the fiscal year begin date held in session; the full
                ' year ends 12 months later minus one day.
                ldtFromDate = Session("gs_CoFYBeginDate")
                ldtToDate = Now.ToShortDateString

            Case "THIS FISCAL YEAR"
                ldtFromDate = Session("gs_CoFYBeginDate")
                ldtToDate = DateAdd(DateInterval.Month, 12, ldtFromDate)
                ldtToDate = DateAdd(DateInterval.Day, -1, ldtToDate)

            Case "LAST 2 MONTHS"
                ldtFromDate = DateAdd(DateInterval.Month, -1, Now).ToString
                ldtToDate = DateAdd(DateInterval.Month, -1, Now).ToString
                liNumDays = Val(DatePart(DateInterval.Day, ldtFromDate)) - 1
                ldtFromDate = DateAdd(DateInterval.Day, -1 * liNumDays, ldtFromDate)

                ldtToDate = DateAdd(DateInterval.Month, 1, ldtFromDate)
                ldtToDate = DateAdd(DateInterval.Day, -1, ldtToDate)

                ' Last month's bounds are computed first, then the start moves back one more
                ' month: in March this gives 1 Jan to the end of February, leaving the current
                ' month out.
                ldtFromDate = DateAdd(DateInterval.Month, -1, ldtFromDate).ToString

            Case "LAST 3 MONTHS"
                ldtFromDate = DateAdd(DateInterval.Month, -1, Now).ToString
                ldtToDate = DateAdd(DateInterval.Month, -1, Now).ToString
                liNumDays = Val(DatePart(DateInterval.Day, ldtFromDate)) - 1
                ldtFromDate = DateAdd(DateInterval.Day, -1 * liNumDays, ldtFromDate)

                ldtToDate = DateAdd(DateInterval.Month, 1, ldtFromDate)
                ldtToDate = DateAdd(DateInterval.Day, -1, ldtToDate)

                ' As above but two extra months back: in March, 1 Dec to the end of February.
                ldtFromDate = DateAdd(DateInterval.Month, -2, ldtFromDate).ToString

            Case "CUSTOM"
                ' User text is taken as typed and reformatted by the write-back below.
                ldtFromDate = txtDateFrom1.Text
                ldtToDate = txtDateTo1.Text
        End Select
        ' ALL has already filled its boxes, so only the other periods are reformatted here.
        If ddPTOPeriod.SelectedValue.ToString.ToUpper <> "ALL" Then
            txtDateFrom1.Text = gf_ConvertDateToString(ldtFromDate.Day, ldtFromDate.Month, ldtFromDate.Year)
            txtDateTo1.Text = gf_ConvertDateToString(ldtToDate.Day, ldtToDate.Month, ldtToDate.Year)
        End If
    End Sub


    Protected Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles lnkPrint.Click
        ' Stored before opening the report so the report side can tell which page sent it.
        Session("CalledFrom") = "Billing/InvReview.aspx"
        ' The template name is copied only when a row is selected and its text is not blank;
        ' otherwise the value already in session is left as it is.
        If gridIR.SelectedIndex <> -1 Then
            If CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceTemplate"), TextBox) IsNot Nothing Then
                If CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceTemplate"), TextBox).Text.Trim <> "" Then
                    Session("IR_ProjectInvoiceFile") = CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceTemplate"), TextBox).Text
                End If
            End If
        End If
        gp_OpenReport("IR", Session, Me.Page, True, False)
    End Sub

    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        ' Passes Nothing for both arguments, which the link handler never reads.
        lnkPrint_Click(Nothing, Nothing)
    End Sub

#End Region

#Region " Page Functions "


    ''' <summary>
    ''' Builds the sort string from session state: the first click on "InvoiceNo" gives "InvoiceNo
    ''' ASC", a second click gives DESC, and a third gives ASC again.
    ''' </summary>
    Private Sub gridIR_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridIR.SortCommand
        Dim lsSortExpression As String = String.Empty
        Dim lw_DataView As DataView = Nothing

        Try
            'sort by this field
            If Session("Collection_IR_LastSortField") = e.SortExpression.ToString Then
                'sort different order
                If Session("Collection_IR_LastSortOrder") = "ASC" Then
                    lsSortExpression = e.SortExpression.ToString & " DESC"
                    Session("Collection_IR_LastSortOrder") = "DESC"
                Else
                    lsSortExpression = e.SortExpression.ToString & " ASC"
                    Session("Collection_IR_LastSortOrder") = "ASC"
                End If
            Else
                'new field
                lsSortExpression = e.SortExpression.ToString & " ASC"
                Session("Collection_IR_LastSortOrder") = "ASC"
            End If

            ' The sort is applied to a view, so the DataTable kept in session keeps its row order.
            lw_DataView = New DataView(DirectCast(Session("Collection_dtIR"), DataTable))
            lw_DataView.Sort = lsSortExpression

            'bind to the grid
            gridIR.SelectedIndex = -1

            ' The selection was cleared first because row positions change after the sort.
            gridIR.DataSource = lw_DataView
            gridIR.DataBind()

            ' Saved after the bind so the next click is compared against this column.
            Session("Collection_IR_LastSortField") = e.SortExpression.ToString
        Catch ex As Exception

        Finally
            lw_DataView.Dispose()

        End Try
    End Sub

    Protected Sub cmdLinkFile_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdLinkFile.Click
        ' Forwards so the image button and the link share one code path.
        lnkAttachFiles_Click(Nothing, Nothing)
    End Sub


    Protected Sub lnkAttachFiles_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles lnkAttachFiles.Click
        Dim lsKey As String = ""
        Dim lsLink As String
        Try
            ' With no row selected, SelectedIndex is -1 and the Items indexer throws
            ' ArgumentOutOfRangeException, which prompts the user; any other failure leaves the
            ' key empty without a message.
            lsKey = CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceNo"), TextBox).Text
        Catch ReferenceException As ArgumentOutOfRangeException
            lsKey = ""
            Alert.Show("Please select a row from the grid.", "alert")
        Catch ex As Exception
            lsKey = ""
        End Try
        Const cnTypeInvoice As Integer = 9

        ' The key is URL-encoded for the query string, then JavaScript-encoded so it can sit
        ' inside the quoted script literal.
        lsLink = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(lsKey)) & "&Type=" & cnTypeInvoice & "'"

        If lsKey <> "" Then
            ' The script is registered only when a key was found; because the window is named
            ' FileAttach, the browser reuses an already open window of that name.
            ClientScript.RegisterClientScriptBlock(GetType(CollectionInvoices), "MyWin", lsLink & _
                ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, " & _
                "width=630');Wnd.focus()</script>")
        End If
    End Sub
#End Region

End Class
