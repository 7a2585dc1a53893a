' Recalculates a row of the grid gridBR when a user edits one of its text boxes, and closes the
' page. Each TextChanged handler gets the row index from the sender's client ID and then calls
' fp_UpdateRowTotals for the edited column. The percent handler also keeps the last accepted value
' in ViewState, keyed by the text box's client ID, and rewrites the box as a formatted number.
' Both close controls run the same fp_Close sequence.
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.StringComparer
Imports Microsoft.VisualBasic
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports CrystalDecisions.Web
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.IO.StringReader
Imports System.Globalization
Imports System.Globalization.RegionInfo
Imports System.Web.UI.ImageClickEventArgs
Partial Public Class br
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

#End Region

#Region " User Defined Functions "

	Protected Sub txtPercentComplete_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		' The row index comes from the client ID: "gridBR_ctl05_txtPercentComplete" becomes "05",
		' then 5, minus 2 gives row 3, so ctl02 maps to row 0. Any other ID shape makes the
		' implicit Int32 conversion throw.
		Dim vs_RowIndex As String = sender.clientid
		vs_RowIndex = vs_RowIndex.Replace("gridBR_ctl", "")
		vs_RowIndex = vs_RowIndex.Replace("_txtPercentComplete", "")
		Dim v_index As Int32 = vs_RowIndex
		v_index = v_index - 2

		' An empty box restores the last value stored for it. If none is stored, the box and
		' ViewState are both set to "0", so a later empty entry restores 0.
		If CType(gridBR.Rows(v_index).FindControl("txtPercentComplete"), TextBox).Text = "" Then
			Alert.Show("Percent complete value is required. Please enter the necessary data.", "alert")
			CType(Me.gridBR.Rows(v_index).FindControl("txtPercentComplete"), TextBox).Focus()
			If Not ViewState(CType(gridBR.Rows(v_index).FindControl("txtPercentComplete"), TextBox).ClientID) = Nothing Then
				CType(gridBR.Rows(v_index).FindControl("txtPercentComplete"), TextBox).Text = ViewState(CType(gridBR.Rows(v_index).FindControl("txtPercentComplete"), TextBox).ClientID)
			Else
				CType(gridBR.Rows(v_index).FindControl("txtPercentComplete"), TextBox).Text = "0"
				ViewState(CType(gridBR.Rows(v_index).FindControl("txtPercentComplete"), TextBox).ClientID) = "0"
			End If
		Else
			' A non-empty entry becomes the value that a later empty entry restores.
			ViewState(CType(gridBR.Rows(v_index).FindControl("txtPercentComplete"), TextBox).ClientID) = CType(gridBR.Rows(v_index).FindControl("txtPercentComplete"), TextBox).Text
		End If
		' The percent array is refilled before the row totals, so PercentComplete and then
		' AmtNextDue are recomputed from the new percentage.
		ViewState("fb_PercentageChanged") = True
		fp_ReFillPercentCompleteArray()
		fp_UpdateRowTotals(v_index, "PercentComplete")
		fp_UpdateRowTotals(v_index, "AmtNextDue")

		Dim vs_Value As String = gp_GetCellText(gridBR.Rows(v_index), "ContractAmount")
		Dim vd_Value As Double
		' An entry that contains the currency symbol is read as an amount and turned into a
		' percent of cell 16's value, for example 500 against 2000 gives 25. A cell value of zero
		' or less yields 0.
		If CType(gridBR.Rows(v_index).FindControl("txtPercentComplete"), TextBox).Text.Contains(gs_decCurrSym) Then
			' The "&#160;" entity is removed so the cell text converts to a Double.
			vd_Value = FormatNumber(CType(Me.gridBR.Rows(v_index).Cells(16).Text.Replace("&#160;", ""), Double), gs_BQNumberFormatInfo.NumberDecimalDigits)
			If vd_Value > 0 Then
				CType(gridBR.Rows(v_index).FindControl("txtPercentComplete"), TextBox).Text = FormatNumber((gf_ConvertUSNumToGlobalDecimal(CType(gridBR.Rows(v_index).FindControl("txtPercentComplete"), TextBox).Text.Replace(gs_decCurrSym, "")) / vd_Value) * 100, gs_BQNumberFormatInfo.NumberDecimalDigits)
			Else
				CType(gridBR.Rows(v_index).FindControl("txtPercentComplete"), TextBox).Text = 0
			End If
		Else
			' A plain entry is only reformatted to the configured decimal digits when
			' ContractAmount is positive; otherwise it is forced to 0.
			If CType(vs_Value, Double) > 0 Then

				CType(gridBR.Rows(v_index).FindControl("txtPercentComplete"), TextBox).Text = FormatNumber(CDbl(gf_ConvertUSNumToGlobalDecimal(CType(gridBR.Rows(v_index).FindControl("txtPercentComplete"), TextBox).Text)), gs_BQNumberFormatInfo.NumberDecimalDigits)
			Else
				CType(gridBR.Rows(v_index).FindControl("txtPercentComplete"), TextBox).Text = 0
			End If
		End If
	End Sub

	''' <summary>
	''' Uses the same client-ID-to-row mapping as the percent handler, without any empty-value
	''' handling.
	''' </summary>
	Protected Sub txtDiscount_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim vs_RowIndex As String = sender.clientid
		vs_RowIndex = vs_RowIndex.Replace("gridBR_ctl", "")
		vs_RowIndex = vs_RowIndex.Replace("_txtDiscount", "")
		Dim v_index As Int32 = vs_RowIndex
		v_index = v_index - 2
		fp_UpdateRowTotals(v_index, "Discount")
	End Sub
	Protected Sub txtExpenses_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim vs_RowIndex As String = sender.clientid
		vs_RowIndex = vs_RowIndex.Replace("gridBR_ctl", "")
		vs_RowIndex = vs_RowIndex.Replace("_txtExpenses", "")
		Dim v_index As Int32 = vs_RowIndex
		v_index = v_index - 2
		fp_UpdateRowTotals(v_index, "Expense")
	End Sub
	Protected Sub txtInvDate_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
	End Sub
#End Region

#Region " Internal Process Control "
	Protected Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
		fp_Close()
	End Sub
	Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
		fp_Close()
	End Sub
	Protected Sub fp_Close()
		fp_SaveDisplaySettings()
		' Display settings are saved first, then state is reset. The client script then calls
		' LogoutNavigator when the response loads.
		gp_ResetTEEL(False)
		Session("ResetTEEL") = False
		Me.MaintainScrollPositionOnPostBack = False

		Page.ClientScript.RegisterClientScriptBlock(GetType(br), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")

	End Sub

#End Region
End Class
