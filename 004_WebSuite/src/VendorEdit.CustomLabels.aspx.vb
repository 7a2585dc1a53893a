' Loads the vendor custom-field captions and field types from the CustomLabel table into session
' variables, then copies the captions onto this page's labels and total captions. Default captions
' are written to session first, and the database only overrides those whose row has a non-null
' caption. A second routine shows or hides the attach-file and record navigation controls by
' session edit mode, and enables the clone, group, convert and web-user controls from session
' permission values.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class Vendor_VendorEdit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Writes default captions to session before querying, so any field with no CustomLabel row
    ''' keeps its default text on the page.
    ''' </summary>
    Private Sub fp_GetVendorCustomLabel()
        ''Declare variables
        Dim mySQL As String
        Dim myReader As System.Data.OleDb.OleDbDataReader = Nothing
        Dim myCmd As System.Data.OleDb.OleDbCommand

        'initialize lables
        Session("gs_Vendor_CusLabels_1") = "Custom 1"
        Session("gs_Vendor_CusLabels_2") = "Custom 2"
        Session("gs_Vendor_CusLabels_3") = "Custom 3"
        Session("gs_Vendor_CusLabels_4") = "Custom 4"
        Session("gs_Vendor_CusLabels_5") = "Custom 5"
        Session("gs_Vendor_CusLabels_6") = "Ded Amt 1"
        Session("gs_Vendor_CusLabels_7") = "Ded Amt 2"
        Session("gs_Vendor_CusLabels_8") = "Other Hours 1"
        Session("gs_Vendor_CusLabels_9") = "Other Hours 2"
        Session("gs_Vendor_CusLabels_10") = "State"
        Session("gs_Vendor_CusLabels_11") = "Zip"
        Session("gs_Vendor_CusLabels_12") = "Pension"

        ' Cleared on every call so a type loaded for a previous session state does not survive
        ' when its row is missing.
        Session("VenOther1Type") = ""
        Session("VenOther2Type") = ""
        Session("VenOther3Type") = ""
        Session("VenOther4Type") = ""
        Session("VenOther5Type") = ""

        mySQL = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel WHERE cTableName = 'Vendor'"

        ' Runs on the connection held in Session("cnGlobal"), which must already be open; this
        ' routine never opens or closes it.
        myCmd = New OleDbCommand(mySQL, Session("cnGlobal"))
        Try
            myReader = myCmd.ExecuteReader()

            While myReader.Read
                ' The name is upper-cased before matching, so "other3" and "OTHER3" are treated
                ' alike; "STATE LABEL" and "ZIP LABEL" must include the space. Example: row
                ' ("other3", "Region") sets gs_Vendor_CusLabels_3 to "Region", and the label below
                ' becomes "Region:".
                Select Case CType(myReader.Item("cFieldName"), String).ToUpper
                    Case "OTHER1"
                        ' A null caption keeps the default set above instead of overwriting it.
                        If Not IsDBNull(myReader.Item("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_1") = myReader.Item("cFieldCaption")
                        End If
                        ' Appending "" turns a DBNull type into an empty string; the type is
                        ' stored even when the caption is null.
                        Session("VenOther1Type") = myReader.Item("cFieldType") & ""
                    Case "OTHER2"
                        If Not IsDBNull(myReader.Item("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_2") = myReader.Item("cFieldCaption")
                        End If
                        Session("VenOther2Type") = myReader.Item("cFieldType") & ""
                    Case "OTHER3"
                        If Not IsDBNull(myReader.Item("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_3") = myReader.Item("cFieldCaption")
                        End If
                        Session("VenOther3Type") = myReader.Item("cFieldType") & ""
                    Case "OTHER4"
                        If Not IsDBNull(myReader.Item("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_4") = myReader.Item("cFieldCaption")
                        End If
                        Session("VenOther4Type") = myReader.Item("cFieldType") & ""
                    Case "OTHER5"
                        If Not IsDBNull(myReader.Item("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_5") = myReader.Item("cFieldCaption")
                        End If
                        Session("VenOther5Type") = myReader.Item("cFieldType") & ""
                    ' These fields only carry a caption; no type is recorded for them.
                    Case "DEDUCT1AMT"
                        If Not IsDBNull(myReader.Item("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_6") = myReader.Item("cFieldCaption")
                        End If
                    Case "DEDUCT2AMT"
                        If Not IsDBNull(myReader.Item("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_7") = myReader.Item("cFieldCaption")
                        End If
                    Case "OTHERHRS1"
                        If Not IsDBNull(myReader.Item("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_8") = myReader.Item("cFieldCaption")
                        End If
                    Case "OTHERHRS2"
                        If Not IsDBNull(myReader.Item("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_9") = myReader.Item("cFieldCaption")
                        End If
                    Case "STATE LABEL"
                        If Not IsDBNull(myReader.Item("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_10") = myReader.Item("cFieldCaption")
                        End If
                    Case "ZIP LABEL"
                        If Not IsDBNull(myReader.Item("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_11") = myReader.Item("cFieldCaption")
                        End If
                    Case "PENSIONPERC"
                        If Not IsDBNull(myReader.Item("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_12") = myReader.Item("cFieldCaption")
                        End If
                End Select
            End While


        Catch exc As Exception

            'NOP

        Finally
            ' Any exception from the query or the loop is swallowed by the empty Catch, so
            ' captions read before the failure stay and the rest keep their defaults; the reader
            ' is closed either way.
            If myReader IsNot Nothing Then
                myReader.Close()
            End If
            myReader = Nothing
            myCmd.Dispose()
            myCmd = Nothing
            mySQL = Nothing

        End Try

        ' In VB a missing session value compares equal to "", so the ID label keeps its markup
        ' text when no vendor label is set.
        If Session("VNDRCustonLabel") <> "" Then
            Me.lblEmpID.Text = Session("VNDRCustonLabel") & " ID" & ":"
        End If

        ' Only captions 1-5, 10 and 11 are applied to labels here; captions 6-9 and 12 are set in
        ' session but not used in this routine.
        If Session("gs_Vendor_CusLabels_1") <> "" Then
            Me.lblEmpOther1.Text = Session("gs_Vendor_CusLabels_1") & ":"
        End If
        If Session("gs_Vendor_CusLabels_2") <> "" Then
            Me.lblEmpOther2.Text = Session("gs_Vendor_CusLabels_2") & ":"
        End If
        If Session("gs_Vendor_CusLabels_3") <> "" Then
            Me.lblEmpOther3.Text = Session("gs_Vendor_CusLabels_3") & ":"
        End If
        If Session("gs_Vendor_CusLabels_4") <> "" Then
            Me.lblEmpOther4.Text = Session("gs_Vendor_CusLabels_4") & ":"
        End If
        If Session("gs_Vendor_CusLabels_5") <> "" Then
            Me.lblEmpOther5.Text = Session("gs_Vendor_CusLabels_5") & ":"
        End If

        If Session("gs_Vendor_CusLabels_10") <> "" Then
            Me.lblEmpState.Text = Session("gs_Vendor_CusLabels_10") & ":"
        End If
        If Session("gs_Vendor_CusLabels_11") <> "" Then
            Me.lblEmpZip.Text = Session("gs_Vendor_CusLabels_11") & ":"
        End If


        If Session("VNDRCustonLabel") <> "" Then
            ' The text boxes are found by fixed row and cell positions (rows 1, 2 and 5, cell 1)
            ' in Table1, so changing the table layout stops these lookups from finding them.
            CType(Table1.Rows(1).Cells(1).FindControl("TotalVendorBillTime"), TextBox).Text = "Total " & Session("VNDRCustonLabel") & " Bill Time: "
            CType(Table1.Rows(2).Cells(1).FindControl("lblAllowedHrs_HOL"), TextBox).Text = "Total " & Session("VNDRCustonLabel") & " Bill Expenses: "
            CType(Table1.Rows(5).Cells(1).FindControl("TextBox1"), TextBox).Text = "Total " & Session("VNDRCustonLabel") & " Charges: "
        End If
        ' Uses the employee label from session, not a vendor one; if it is empty the link reads
        ' "Convert to ".
        lnkCovertToEmp.Text = "Convert to " & Session("gs_Employee_CusLabels_0")
    End Sub

    ''' <summary>
    ''' Sets control visibility and enablement from session mode and permission values.
    ''' </summary>
    Private Sub fp_HideShowControls()
        ' Only the exact value "Edit" shows the attach and previous/next controls; any other mode,
        ' including a missing one, hides them.
        If Session("EmpMode") = "Edit" Then
            cmdLinkFile.Visible = True
            lnkAttachFiles.Visible = True
            cmdNext.Visible = True
            lnkNext.Visible = True
            cmdPrevious.Visible = True
            lnkPrevious.Visible = True
        Else
            cmdLinkFile.Visible = False
            lnkAttachFiles.Visible = False
            cmdNext.Visible = False
            lnkNext.Visible = False
            cmdPrevious.Visible = False
            lnkPrevious.Visible = False
        End If
        ' Each session permission value is implicitly converted to Boolean, and a missing key
        ' converts to False, which disables the control.
        cmdClone.Enabled = Session("AllowAddNew_Vendor")
        lnkClone.Enabled = Session("AllowAddNew_Vendor")
        cmdGroup.Enabled = Session("AllowGroupToUse_Emp")
        lnkGroup.Enabled = Session("AllowGroupToUse_Emp")

        'Making Web User Check Box Read only for Non Admins
        If UCase(Session("gs_UserID")) = "SUPERVISOR" Then
            ' The check is case-insensitive; the box is never disabled here, so for other users it
            ' keeps whatever Enabled state it already had.
            chkWebUser.Enabled = True
        End If

        ' Converting to an employee depends on the employee add permission, not the vendor one.
        lnkCovertToEmp.Enabled = Session("AllowAddNew_Emp")
    End Sub


End Class
