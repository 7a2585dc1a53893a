' Applies the signed-in user's permissions to the time entry page by reading flags from Session
' and ViewState, then enabling, disabling, showing or hiding buttons, links and fields. Each
' permission usually drives a command button and its matching link together, so the pair stays in
' step. When the security flag is off, only the print, submit and approve controls are switched
' on, and everything else keeps its existing state. A user without the time entry access flags
' gets a permission message instead of the page.
Imports System.Data.SqlClient
Imports System.Web.Script.Serialization
Imports System.Web.Services


Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Reads the custom field and account flags from ViewState rather than Session, so those values
    ''' must already be stored in the page's ViewState before this runs.
    ''' </summary>
    Private Sub setSecurity()
        ' Every permission below is applied only when this flag is True; otherwise the final Else
        ' branch runs instead.
        If Session("gb_SecurityOn") = True Then
            If Session("MainSecurity_Find") = False Then
                lnkFind.Enabled = False
                cmdFind.Enabled = False
            Else
                lnkFind.Enabled = True
                cmdFind.Enabled = True
            End If
            ' Access is refused if either flag is False, and Response.End stops the page at once,
            ' so none of the later settings here and none of the form is produced.
            If Session("giAllowToUseTC") = False OrElse Session("Module_AllowToUse_SV_Only") = False Then
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If
            ' The update right also governs submitting, so a user who cannot update cannot submit
            ' either.
            If Session("giTEAllowUpdate") = True Then
                cmdUpdate.Enabled = True
                lnkUpdate.Enabled = True
                cmdSubmit.Enabled = True
                lnkSubmit.Enabled = True
            Else
                cmdUpdate.Enabled = False
                lnkUpdate.Enabled = False
                cmdSubmit.Enabled = False
                lnkSubmit.Enabled = False
            End If

            If Session("giTEAllowDelete") = True Then
                cmdDelete.Enabled = True
                lnkDelete.Enabled = True
            Else
                cmdDelete.Enabled = False
                lnkDelete.Enabled = False
            End If

            ' The add-new right governs saving as well as creating entries.
            If Session("giTEAllowAddNew") = True Then
                cmdSave.Enabled = True
                lnkSave.Enabled = True
                cmdNew.Enabled = True
                lnkNew.Enabled = True
            Else
                cmdSave.Enabled = False
                lnkSave.Enabled = False
                cmdNew.Enabled = False
                lnkNew.Enabled = False
            End If
            If Session("giTERUDNUrTEs") = True Then
            End If


            'Bill / Non Bill
            If Session("giAllowBN_NB") = True Then
                chkBillable.Enabled = True
            Else
                chkBillable.Enabled = False
            End If



            If Session("giTEAllowPrint") = True Then
                cmdPrint.Enabled = True
                lnkPrint.Enabled = True

            Else
                cmdPrint.Enabled = False
                lnkPrint.Enabled = False
                ' Along with disabling the link, its onclick attribute is removed, so no
                ' client-side print handler is left on it.
                lnkPrint.Attributes.Remove("onclick")
            End If
            If Session("giTEAdjustDateBeyondSystemSettings") = True Then
            End If
            If Session("gi_TEAllowBilledEdit") = True Then
            End If
            'memo

            If Session("giTEAllowMemo") = True Then
                txtTEMemo.Enabled = True
            Else
                txtTEMemo.Enabled = False
            End If

            'cost rates
            If Session("gi_TEShowBill_CostRates") = True Then
                txtTEBillRate.Visible = True
                txtTECostRate.Visible = True
                lblTECostRate.Visible = True
                lblTEBillRate.Visible = True
            Else
                txtTEBillRate.Visible = False
                txtTECostRate.Visible = False
                lblTECostRate.Visible = False
                lblTEBillRate.Visible = False

            End If
            ' This runs after the bill and cost rate block, so hiding the cost rate wins; with
            ' both flags True, only the bill rate and its label stay visible.
            If Session("gi_TEHideCostRate") = True Then
                txtTECostRate.Visible = False
                lblTECostRate.Visible = False
            End If
            If Session("gi_TEAllowPostedEdit") = True Then
            End If
            If Session("gi_TEAllowDescriptionEdit") = True Then
                txtTEDescription.Enabled = True
            Else
                txtTEDescription.Enabled = False
            End If
            If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
            End If

            If Session("gi_TEAllow_OT") = True Then
                chkOT.Enabled = True
            Else
                chkOT.Enabled = False
            End If

            If Session("giTEAccesTopEval") = True Then
            End If

            'Custom Fields
            If Session("gi_TEShowClassification") = False Then
                ' These fields are hidden through CSS rather than Visible, so the controls are
                ' still rendered in the client page; the Else branch sets the styles back to
                ' shown.
                txtClassification.Style.Add("display", "none")
                txtClassification.Style.Add("visibility", "hidden")
                lblClassification.Style.Add("display", "none")
                lstClassification.Style.Add("display", "none")
            Else
                txtClassification.Style.Add("display", "block")
                txtClassification.Style.Add("visibility", "visible")
                lblClassification.Style.Add("display", "block")
                lstClassification.Style.Add("display", "block")
            End If


            ' A custom field shows only when its flag allows it and the user's own preference is
            ' True; when the flag is False, the preference is ignored.
            If ViewState("gi_TEShowCustom_1") = False Then
                txtOther1.Visible = False
                lblOther1.Visible = False
            Else
                ' The stored preference is converted to Boolean when it is assigned to Visible.
                txtOther1.Visible = ViewState("ShowCustomTE_1_UserPref")
                lblOther1.Visible = ViewState("ShowCustomTE_1_UserPref")
            End If


            If ViewState("gi_TEShowCustom_2") = False Then
                txtOther2.Visible = False
                lblOther2.Visible = False
            Else
                txtOther2.Visible = ViewState("ShowCustomTE_2_UserPref")
                lblOther2.Visible = ViewState("ShowCustomTE_2_UserPref")
            End If
            If ViewState("gi_TEShowCustom_3") = False Then
                txtOther3.Visible = False
                lblOther3.Visible = False
            Else
                txtOther3.Visible = ViewState("ShowCustomTE_3_UserPref")
                lblOther3.Visible = ViewState("ShowCustomTE_3_UserPref")
            End If
            ' The income and expense account fields use the same CSS hiding as the classification
            ' fields, so they are still rendered even when hidden.
            If ViewState("giTE_HideIncomeAccount") = True Then
                txtIncomeAccount.Style.Add("display", "none")
                txtIncomeAccount.Style.Add("visibility", "hidden")
                lblIncomeAcount.Style.Add("display", "none")
                lstIncomeAccount.Style.Add("display", "none")
            Else
                txtIncomeAccount.Style.Add("display", "block")
                txtIncomeAccount.Style.Add("visibility", "visible")
                lblIncomeAcount.Style.Add("display", "block")
                lstIncomeAccount.Style.Add("display", "block")
            End If
            If ViewState("giTE_HideExpenseAccount") = True Then
                txtExpenseAccount.Style.Add("display", "none")
                txtExpenseAccount.Style.Add("visibility", "hidden")
                lblExpenseAccount.Style.Add("display", "none")
                lstExpenseAccount.Style.Add("display", "none")
            Else
                txtExpenseAccount.Style.Add("display", "block")
                txtExpenseAccount.Style.Add("visibility", "visible")
                lblExpenseAccount.Style.Add("display", "block")
                lstExpenseAccount.Style.Add("display", "block")
            End If
        Else
            ' With security off, nothing is disabled here; only these five controls are enabled,
            ' and the rest keep whatever state they already had.
            cmdPrint.Enabled = True
            lnkPrint.Enabled = True
            cmdSubmit.Enabled = True
            lnkSubmit.Enabled = True
            chkApproved.Enabled = True

        End If
    End Sub


End Class
