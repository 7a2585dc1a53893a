' A popup page where a payment's amount, method, reference, memo, date and client notes are
' entered, and on save copied into session variables before the window closes itself through
' client script. Each request first checks the session and stops if it has expired. On the first
' load, the date dropdowns are set to today, the amount is prefilled from the pPaidToday
' parameter, and the lists are filled. Whenever pTotal arrives it is kept in Session("slblTotal"),
' which the save later needs to compute the balance due.
Option Explicit On


Imports System.Data.OleDb

Partial Public Class Billing_frmPaymentDetail
    Inherits System.Web.UI.Page

  
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        'Check if this is a valid session or not.
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Dropdowns are filled and set to today only on the first load, so a date the user picked
        ' survives postbacks.
        If Page.IsPostBack = False Then

            gp_FillDateDropdowns(cmbDDMonth, cmbDDDay, cmbDDYear, False)

            ' Default date should be today's date
            ' make account ledger date default to system date

            cmbDDDay.SelectedValue = Now.Day
            cmbDDMonth.SelectedValue = Now.Month
            cmbDDYear.SelectedValue = Now.Year

        End If

        ' Declare Variables        
        '@20161208 - [F-0001549] IF STATEMENT CHANGED FROM OR TO AND
        '############
        If Request.Params("pPaidToday") <> Nothing And Request.Params("pTotal") <> Nothing Then
            '############
            If CDbl(Request.Params("pPaidToday").ToString()) > CDbl(Request.Params("pTotal").ToString()) Then
                ' If the amount exceeds the total (for example paid 150 against a total of 100),
                ' an alert and the close script are registered, though the rest of Page_Load still
                ' runs. An equal amount passes.
                Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_frmPaymentDetail), "Message", "<script language=Javascript> alert('Paid amount must be less than invoice amount') </script>")
                cmdClose_Click(Nothing, Nothing)
            End If
        End If

        ' The amount is prefilled only on the first load, so a value the user edited is not
        ' overwritten on postback.
        If Page.IsPostBack = False AndAlso Request.Params("pPaidToday") <> Nothing Then
            txtPayAmt.Text = Request.Params("pPaidToday").ToString()
        End If
        If Request.Params("pTotal") <> Nothing Then
            Session("slblTotal") = Request.Params("pTotal").ToString()
        End If

        If Page.IsPostBack = False Then
            fp_FillUnboundCombos()
        End If

    End Sub

    ''' <summary>
    ''' Method entries come from a fixed array, two of them built from Session("CMainCheck");
    ''' reference and memo entries are the distinct non-empty values already stored in Payment.
    ''' </summary>
    Private Sub fp_FillUnboundCombos()

        ' This procedure fills the unbound combos on this form
        ' The data for these combo boxes comes from a hard coded list rather
        ' than the database, so there is no ability to change the items at
        ' run time.

        ' Declare variables
        Dim ls_Values As String() = {"Cash", _
                                    Session("CMainCheck"), _
                                    "Credit", _
                                    "Debit", _
                                    "Use Retainer", _
                                    "EFT", _
                                    "Money Order", _
                                    "Writeoff", _
                                    "Paypal", _
                                    "E-" & Session("CMainCheck"), _
                                    "Wire Transfer", _
                                    "Other"}


        ' Fill the payment method combo

        cmbMethod.DataSource = Nothing
        cmbMethod.DataSource = ls_Values
        cmbMethod.DataBind()

        ' Any failure while loading the reference or memo lists is swallowed, which can leave
        ' those dropdowns empty or partly bound.
        Try
            Dim ls_SQL As String

            ' Fill the Payment Reference combo    
            cmbRef.DataSource = Nothing
            ls_SQL = "SELECT distinct PayRef FROM Payment Where (PayRef Is Not Null And  PayRef <> '');"
            cmbRef.DataValueField = "PayRef"
            cmbRef.DataTextField = "PayRef"
            cmbRef.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_SQL)
            cmbRef.DataBind()
            ' A blank first item means no stored reference is preselected.
            cmbRef.Items.Insert(0, "")

            cmbMemo.DataSource = Nothing
            ls_SQL = "SELECT distinct PayMemo FROM Payment Where (PayMemo Is Not Null And  PayMemo <> '');"

            cmbMemo.DataValueField = "PayMemo"
            cmbMemo.DataTextField = "PayMemo"
            cmbMemo.DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_SQL)
            cmbMemo.DataBind()
            cmbMemo.Items.Insert(0, "")

        Catch ex As Exception
            ' do nothing
        End Try

    End Sub

    ''' <summary>
    ''' The attributes are added on every request, because attributes set on controls are not kept
    ''' across postbacks.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        cmbDDDay.Attributes.Add("onchange", "javascript:validateDates2('cmbDDDay', 'cmbDDMonth', 'cmbDDYear')")
        cmbDDMonth.Attributes.Add("onchange", "javascript:validateDates2('cmbDDDay', 'cmbDDMonth', 'cmbDDYear')")
        cmbDDYear.Attributes.Add("onchange", "javascript:validateDates2('cmbDDDay', 'cmbDDMonth', 'cmbDDYear')")

        ' make sure timestamp image has the txtCliNotes object as the one with focus when clicked on
        memoTimeStamp.Attributes.Add("onclick", "javascript:insertTimeStamp('txtCliNotes','" & Session("ShortDateTimePattern") & "')")

    End Sub

    Protected Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click

        Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_frmPaymentDetail), "MyWin", "<script language=Javascript>window.close();</script>")
    End Sub
    ''' <summary>
    ''' This handler only registers the close script, so other handlers call it directly with
    ''' Nothing arguments.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click

        Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_frmPaymentDetail), "MyWin", "<script language=Javascript>window.close();</script>")

    End Sub

    ''' <summary>
    ''' Copies the form into session keys for the page that opened this window.
    ''' </summary>
    Private Sub fp_SendValueToMI()
        Session("Pay_Memo ") = cmbMemo.Text
        Session("PayCliNote") = txtCliNotes.Text
        Session("paymethod") = cmbMethod.Text
        Session("PayRef") = cmbRef.Text
        ' If any part of the date is still on its placeholder, the payment date is stored as
        ' DBNull.
        If cmbDDMonth.SelectedValue = "MM" Or cmbDDDay.SelectedValue = "DD" Or cmbDDYear.SelectedValue = "YYYY" Then
            Session("PaymentDate") = DBNull.Value
        Else
            Session("PaymentDate") = CDate(gf_ConvertDateToString(cmbDDDay.SelectedValue, cmbDDMonth.SelectedValue, cmbDDYear.SelectedValue))
        End If

        ' An empty amount leaves any earlier mskPaidToday and slblBalDue values untouched.
        ' Otherwise, with slblTotal 100 and an amount of 40, slblBalDue becomes 60. This needs
        ' slblTotal to have been set from pTotal.
        If txtPayAmt.Text = "" Then
        Else
            Session("mskPaidToday") = FormatCurrency(txtPayAmt.Text, CInt(Session("Decimal_Places")))
            Session("slblBalDue") = CDbl(Session("slblTotal").ToString()) - CDbl(txtPayAmt.Text)
        End If
    End Sub
    ''' <summary>
    ''' Both save handlers do the same thing: store the values, then close the window.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_SendValueToMI()
        cmdClose_Click(Nothing, Nothing)
    End Sub
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SendValueToMI()
        cmdClose_Click(Nothing, Nothing)
    End Sub
End Class
