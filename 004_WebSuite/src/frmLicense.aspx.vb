' Lets a user check and store a company name, license key and registration key. The first load
' fills the name from the Company table. Validate and Save both call ff_ValidateKeys, which
' returns the literal "OK" or a message shown in red. On success, Save reads the module values
' gvi_NumOfPaidUsers, gs_ProdCode and related fields and copies them to session. It then rewrites
' the Company row, the product's BQLicense row and the registration setting, and redirects to
' Session("ReturnURL").
Option Explicit On
Imports System.Data.OleDb

Public Class frmLicense
    Inherits System.Web.UI.Page

#Region " Page Events "
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Setup and the database read run only on the first request, so a postback keeps the text
        ' the user typed.
        If Not Page.IsPostBack Then
            gp_cnGlobal(True)
            fp_ControlAttributes()
            fp_GetData()

        End If
    End Sub

    Protected Sub cmdValidate_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdValidate.Click
        fp_ValidateClick()
    End Sub

    Protected Sub lnkValidate_Click(sender As Object, e As System.EventArgs) Handles lnkValidate.Click
        fp_ValidateClick()
    End Sub
    ''' <summary>
    ''' The image button and the link share this handler; only an "OK" result shows green text with
    ''' the licensed user count and product name.
    ''' </summary>
    Protected Sub fp_ValidateClick()
        Dim vKeyInfo As String = ""
        vKeyInfo = ff_ValidateKeys(txtCompName.Text.Trim, txtLicKey.Text.Trim, txtRegKey.Text.Trim)
        If vKeyInfo = "OK" Then
            lblMessage.ForeColor = Drawing.Color.Green
            lblMessage.Text = "License and Registration Keys are Valid.<BR>" & "Total Licenses = " & gvi_NumOfPaidUsers & "<BR> Product Type = " & gs_ProdFlavorFullName
        Else
            lblMessage.ForeColor = Drawing.Color.Red
            lblMessage.Text = vKeyInfo
        End If

    End Sub
    ''' <summary>
    ''' Checks stop at the first failure, in a fixed order: blank fields, then the license key, then
    ''' the registration key. For example, a blank registration key returns the blank-field message
    ''' without calling either key check.
    ''' </summary>
    Protected Function ff_ValidateKeys(ByVal pCompanyName As String, ByVal pLicKey As String, ByVal pRegKey As String) As String
        'License Key
        If pCompanyName.Trim = "" Or pLicKey.Trim = "" Or pRegKey.Trim = "" Then
            Return "Company Name, License and Registration Keys cannot be blank"
        End If
        Dim vResult As Integer
        ' Any nonzero result from gf_CheckLicensing counts as invalid. ASP.NET session keys are
        ' case-insensitive, so "CnGlobal" is the same entry as "cnGlobal".
        vResult = gf_CheckLicensing(Session("CnGlobal"), pCompanyName, "WS2012", "BillQuick Web Suite 2012", "2012V130", pLicKey)
        If vResult <> 0 Then
            Return "Invalid License Key"
        End If
        'Registration Key
        Dim vRegKeyOK As Boolean = False
        vRegKeyOK = gf_IsRegKeyOK(pRegKey, pCompanyName, "WS2012E", "2012V130")
        If Not vRegKeyOK Then
            Return "Invalid Registration Key"
        End If
        'OK
        Return "OK"
    End Function
    Protected Sub fp_Save()
        Dim vKeyInfo As String = ""
        vKeyInfo = ff_ValidateKeys(txtCompName.Text.Trim, txtLicKey.Text.Trim, txtRegKey.Text.Trim)
        ' An invalid entry leaves session and database untouched.
        If vKeyInfo <> "OK" Then
            lblMessage.ForeColor = Drawing.Color.Red
            lblMessage.Text = vKeyInfo
            Exit Sub
        End If

        Session("gvi_NumOfPaidWebUsers") = gvi_NumOfPaidUsers
        Session("gs_ProdFlavor") = gs_ProdFlavor
        Session("ProdCode") = gs_ProdCode
        Session("gs_ProdName") = gs_ProdName


        'Save to Company Table
        Dim vSQL As String
        Dim vLastUpdated As String = ""
        ' The timestamp is converted to UTC. It is wrapped in # for Jet date literals and in
        ' single quotes for any other provider.
        Select Case UCase(Session("gs_DataProvider"))
            Case "JET"
                vLastUpdated = "#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"
            Case Else
                vLastUpdated = "'" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
        End Select
        ' If any Company row exists, the UPDATE has no WHERE clause and rewrites every row; an
        ' empty table gets one new row.
        vSQL = "SELECT Count(*) FROM Company;"
        Dim vRowCount As Integer = CInt(mdlGProc.gf_ExecuteQueryScalar(vSQL, Session("cnGlobal")))
        If vRowCount > 0 Then
            vSQL = "UPDATE Company "
            vSQL += "SET CoName = '" & gf_CleanString(txtCompName.Text.Trim) & "', "
            vSQL += "LastUpdated=" & vLastUpdated & ";"
        Else
            vSQL = "INSERT INTO Company(CoName,LastUpdated) "
            vSQL += "VALUES ('" & gf_CleanString(txtCompName.Text.Trim) & "'," & vLastUpdated & ");"
        End If
        ' Errors from the Company write are swallowed, so the license writes still run. Errors in
        ' the later statements are not caught here.
        Try
            gf_ExecuteQuery(Session("cnGlobal"), vSQL)
        Catch ex As Exception
        End Try

        'Save To License Table
        vSQL = "DELETE FROM BQLicense "
        ' Session("ProdCode") was just set to gs_ProdCode. The delete and the insert therefore use
        ' the same key, which leaves one row for the product after both succeed.
        vSQL += "WHERE ProductCode = '" & Session("ProdCode") & "';"
        gf_ExecuteQuery(Session("cnGlobal"), vSQL)
        vSQL = "INSERT INTO BQLicense ("
        vSQL += "ProductCode, LicKey, NumofUsers,LastUpdated) VALUES("
        vSQL += "'" & gs_ProdCode & "',"
        ' Single quotes in the key are doubled so the value stays inside its SQL literal.
        vSQL += "'" & Replace(txtLicKey.Text.Trim, "'", "''") & "',"
        vSQL += "'" & gvi_NumOfPaidUsers & "',"
        vSQL += vLastUpdated & ");"
        gf_ExecuteQuery(Session("cnGlobal"), vSQL)

        'Save Registration Key to Session and BQSTable
        vSQL = "DELETE FROM BQSTable "
        ' Removes any earlier value stored under this parameter name before gf_WriteSettings
        ' stores the new one.
        vSQL += "WHERE ParamName = 'WS2012_REGKEY';"
        mdlGProc.gf_ExecuteQuery(Session("cnGlobal"), vSQL)
        gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "WS2012_REGKEY", txtRegKey.Text.Trim, False, "")

        Response.Redirect(Session("ReturnURL"))
    End Sub
    ''' <summary>
    ''' Only the first Company row is used: the loop exits after one Read. Errors are swallowed, and
    ''' the Finally block closes the reader whether the read succeeded or not.
    ''' </summary>
    Protected Sub fp_GetData()
        Dim cmdCompany As OleDb.OleDbCommand = Nothing
        Dim drCompany As OleDb.OleDbDataReader = Nothing
        Dim vSQL As String = "SELECT * FROM Company ;"
        Try

            cmdCompany = New OleDb.OleDbCommand(vSQL, Session("cnGlobal"))
            drCompany = cmdCompany.ExecuteReader()

            While drCompany.Read
                Session("CurrentDBCompanyName") = drCompany("CoName") & ""
                txtCompName.Text = CStr(drCompany("CoName") & "")
                Exit While
            End While

        Catch ex As Exception
        Finally
            If drCompany IsNot Nothing Then
                If Not drCompany.IsClosed Then drCompany.Close()
            End If
        End Try

    End Sub
    Protected Sub cmdSave_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_Save()
    End Sub
    Protected Sub lnkSave_Click(sender As Object, e As System.EventArgs) Handles lnkSave.Click
        fp_Save()
    End Sub

    Protected Sub cmdClose_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' Passing True ends the response immediately after the redirect.
        Response.Redirect(Session("ReturnURL"), True)
    End Sub

    Protected Sub lnkClose_Click(sender As Object, e As System.EventArgs) Handles lnkClose.Click
        Response.Redirect(Session("ReturnURL"), True)
    End Sub

#End Region

#Region " Custom Methods "
    Private Sub fp_ControlAttributes()
        ' Returning false from onclick stops the image button from posting back.
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/licensing_and_registration.htm',false);return false;")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/licensing_and_registration.htm',false)")
        lblCompName.Text = Session("CompanyCustomLabel") & " Name:"
    End Sub
#End Region

End Class
