' Keeps a manual invoice's totals and line items in step with user edits. A change to the MET
' amount backs the previously stored amount out of the total and balance-due labels and adds the
' new amount. The add-item link and button both save the grid and then append a blank line item.
' Line items live in a DataTable kept in session under MInvmyTable, and fp_GeneralSave
' recalculates totals before any row is added.
Imports Crystal_Functions.Crystal_Functions
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Kept in the current user's session, so each user has their own value; it holds the prior
    ''' amount that is backed out of the totals.
    ''' </summary>
    Private Shared Property fs_GotFocusAmt As String
        Get
            Return CStr(HttpContext.Current.Session("fs_GotFocusAmt"))
        End Get
        Set(ByVal value As String)
            HttpContext.Current.Session("fs_GotFocusAmt") = value
        End Set
    End Property

    Protected Sub txtMET_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMET.TextChanged

        Try

            If Me.txtMET.Text <> "" Then
                Me.txtMET.Text = Me.txtMET.Text.Replace("$", "")
                If IsNumeric(Me.txtMET.Text) = False Then
                    Me.txtMET.Text = "0"
                End If
            End If
            ' Appending an empty string turns a Nothing session value into "", so the next check
            ' can default it to "0".
            fs_GotFocusAmt += ""

            If fs_GotFocusAmt = "" Then
                fs_GotFocusAmt = "0"
            End If

            If Me.lblTotal.Text = "" Then
                Me.lblTotal.Text = FormatCurrency("0", Session("DecimalPlacesForAmounts"))
            End If
            ' The prior amount is backed out before the new one is added: total 100, prior 20, new
            ' 30 gives 100 - 20 + 30 = 110, and the balance due follows the same steps.
            Dim fl_NewTot As String = CStr(CDbl(Me.lblTotal.Text) - CDbl(fs_GotFocusAmt))
            Dim fl_newbal As String


            If Me.lblBalDue.Text = "" Then
                Me.lblBalDue.Text = "0"
            End If

            fl_newbal = CStr(CDbl(Me.lblBalDue.Text) - CDbl(fs_GotFocusAmt))

            Dim fl_NewMETAmt As String = FormatNumber(Me.txtMET.Text & "", gs_DecimalPlacesForAmounts)
            If fl_NewMETAmt = "" Then
                fl_NewMETAmt = "0"
            End If
            fl_NewTot = CStr(CDbl(fl_NewTot) + CDbl(fl_NewMETAmt))
            fl_newbal = CStr(CDbl(fl_newbal) + CDbl(fl_NewMETAmt))

            Me.lblTotal.Text = FormatCurrency(fl_NewTot, gs_DecimalPlacesForAmounts)
            Me.lblBalDue.Text = FormatCurrency(fl_newbal, gs_DecimalPlacesForAmounts)

            If txtMET.Text = "" Then
                txtMET.Text = 0
            End If
            txtMET.Text = FormatCurrency(txtMET.Text, gs_DecimalPlacesForAmounts)
            If Not Me.txtProjectID.Text = "" Then
                fp_ShowAvailableRetainer()
            End If

            ' The edit flag is set only when the new value differs numerically from the prior one,
            ' so reformatting alone does not set it.
            If CDbl(fs_GotFocusAmt) <> CDbl(Me.txtMET.Text) Then
                Me.ViewState("fb_METEdit") = True

            End If
        Catch ex As Exception

        End Try


    End Sub

    Private Sub fp_AddNewRow()
        fp_GeneralSave(False)

        ' The postback event argument DontAddRow lets a caller save and rebind without appending a
        ' row.
        If Request(postEventArgumentID).ToString() <> "DontAddRow" Then
            Dim dataRow As DataRow = CType(Session("MInvmyTable"), DataTable).NewRow()

            ' Column 6 gets the row count before the add, which is the new row's zero-based index:
            ' with 3 rows it gets 3.
            dataRow(6) = CType(Session("MInvmyTable"), DataTable).Rows.Count
            dataRow(7) = "False"

            CType(Session("MInvmyTable"), DataTable).Rows.Add(dataRow)
        End If

        Me.grdManualInv.DataSource = CType(Session("MInvmyTable"), DataTable)
        Me.grdManualInv.DataBind()

        ' An unset flag compares as False, so only an explicit edit mode records that a line was
        ' added there.
        If Me.ViewState("EditModeMI") <> False Then
            Me.ViewState("ADDLineItemINEditMode") = True
        End If
    End Sub

    Protected Sub cmdAddItem_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdAddItem.Click
        fp_AddNewRow()
    End Sub
    Protected Sub lnkAddItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAddItem.Click
        fp_AddNewRow()
    End Sub
    Protected Sub fp_GeneralSave(Optional ByVal pSkipCalcTotals As Boolean = False)

        f_dtManInv = Session("MInvmyTable")


        Dim l_RMAmt As Double = 0

        ' Outside edit mode, project detail is read before row totals and the totals loop can be
        ' skipped; in edit mode, row totals and the totals loop run first, then project detail.
        If Me.ViewState("EditModeMI") <> True Then
            fs_getSelProjectDetail()
            fp_CalcRowTot(False)
            grdManualInv.Columns(1).Visible = True
            If Not pSkipCalcTotals Then fp_CalcArrayTotsLoop()
        Else
            fp_CalcRowTot(True)
            fp_CalcArrayTotsLoop()
            fs_getSelProjectDetail()
            grdManualInv.Columns(1).Visible = True
        End If


        ' With no row in edit, the rebuilt grid shows every row read-only.
        grdManualInv.EditItemIndex = -1
        fp_PopulateManualInvoiceGrid(0, False)


    End Sub
End Class
