Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Checks the session and billing rights, then on the first request builds the line table and
    ''' either restores the invoice left for the time/expense details screens or starts a new one
    ''' (from the budget or estimate named in the URL when given). The amount boxes post back with
    ''' calTotalAmt_* as event target to have the amount due recalculated.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        fp_GetBRSecurity(Session("gs_UserID"))
        If Session("ManInv_SessionGUID") Is Nothing Then Session("ManInv_SessionGUID") = Guid.NewGuid()
        ManInv_SessionGUID = Session("ManInv_SessionGUID")
        If Request.Params("BgtCalledFrm") <> Nothing Then Session("pBgtCalledFrm") = Request.Params("BgtCalledFrm")

        If Not IsPostBack Then
            gp_FillDateDropdowns(ddMonth, ddday, ddYear, True)
            gp_FillDateDropdowns(ddTEMonthFrom, ddTEDayFrom, ddTEYearFrom, True)
            gp_FillDateDropdowns(ddTEMonthTo, ddTEDayTo, ddTEYearTo, True)
            gp_FillNumofGridRowsDropdown(ddRows)
            fp_MICustomLabels()
            fp_FillAccountCombos()
            fp_CreateDataStructure()
            If Session("ReturnURL") = "ManualInvoice.aspx" AndAlso fb_IsTEELEdited Then
                Session("ReturnURL") = Nothing
                fp_getLastSettings()
                If fi_CurrBSProcessed = -1 Then
                    ' The billing schedule line picked before the details is built again, with the entries held, into the grid's empty rows.
                    fp_PopulateManualInvoiceGrid()
                    CreateInvoiceFromBS(ddBillingSchedule.SelectedValue, txtProjectID.Text.Trim)
                Else
                    AutoFill()
                End If
                ' The details' choice holds for the next load too, so that a line picked now takes up the ticked entries only.
                fb_IsTEELEdited = True
            Else
                fp_NewMInvoice()
                fp_GetLastUserInfo()
                If Request.Params("BudgetID") <> Nothing Then
                    fp_CreateInvFromBudget(Request.Params("BudgetID"))
                ElseIf Request.Params("EstimateID") <> Nothing Then
                    fp_CreateInvFromEstimate(Request.Params("EstimateID"))
                End If
            End If
        ElseIf Request.Params(postEventSourceID) & "" Like "calTotalAmt_*" Then
            fp_RecalcAmountDue(Request.Params(postEventSourceID))
        End If
    End Sub

End Class
