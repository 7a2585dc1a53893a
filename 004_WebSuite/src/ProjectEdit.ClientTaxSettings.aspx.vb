' Fills the page's tax and invoicing checkboxes from the client record whose ID is in the client
' textbox. Each flag is copied only while its box is unchecked, so client settings can tick a box
' but never clear one. An unknown ID raises a browser alert instead.
Option Explicit On
Option Strict On
Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Microsoft.VisualBasic.Financial
Partial Public Class Project_ProjectEdit
    Inherits System.Web.UI.Page

    Private Sub fp_UseClientTaxExp()
        Dim lvSqlStmt As String
        lvSqlStmt = "SELECT NoTax,Joint_Invoice,Email_Invoice,MSTNoItemTax,METNoItemTax "
        ' Single quotes in the trimmed ID are doubled to keep it inside the SQL string literal;
        ' for example, O'Neil becomes O''Neil.
        lvSqlStmt = lvSqlStmt & "FROM Client WHERE ClientID = '" & Replace(Trim(txtClientAjax.Text), "'", "''") & "';"

        Dim lvDT_Tax As New DataTable
        lvDT_Tax = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lvSqlStmt, 1, 10, 10, True)
        If lvDT_Tax.Rows.Count > 0 Then
            If chkTaxExempted.Checked = True Then

            Else
                ' CBool throws on a null NoTax, Joint_Invoice or Email_Invoice, since only the two
                ' item-tax columns are null-checked.
                chkTaxExempted.Checked = CBool(lvDT_Tax.Rows(0).Item("NoTax"))
            End If

            If chkJoint_Invoice.Checked = True Then

            Else
                chkJoint_Invoice.Checked = CBool(lvDT_Tax.Rows(0).Item("Joint_Invoice"))
            End If
            If chkEmail_Invoice.Checked = True Then

            Else
                chkEmail_Invoice.Checked = CBool(lvDT_Tax.Rows(0).Item("Email_Invoice"))
            End If

            If chkMSTExcServiceTax.Checked = True Then

            Else
                ' A null value leaves the box unchecked.
                If Not IsDBNull(lvDT_Tax.Rows(0).Item("MSTNoItemTax")) Then
                    chkMSTExcServiceTax.Checked = CBool(lvDT_Tax.Rows(0).Item("MSTNoItemTax"))
                End If
            End If

            If chkMETExcExpenseTax.Checked = True Then

            Else
                If Not IsDBNull(lvDT_Tax.Rows(0).Item("METNoItemTax")) Then
                    chkMETExcExpenseTax.Checked = CBool(lvDT_Tax.Rows(0).Item("METNoItemTax"))
                End If
            End If


        Else
            ' The script is registered under a fixed type and key, so the alert appears at most
            ' once per page render.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> alert('Client ID does not Exist in database.' ); </script>")
            Exit Sub
        End If

    End Sub


End Class
