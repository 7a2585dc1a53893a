Imports System.Data.OleDb
Imports System.Math
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Configuration


Partial Public Module mdlGProc


#Region "...Custom Values Inherited from Parent Module..."

    Public Sub gp_HandleInheritedCustomValuesAndTypes(ByVal sSQL As String, ByVal TxtOther1 As System.Web.UI.WebControls.TextBox, _
                                                      ByVal Other1Type As String, ByVal TxtOther2 As System.Web.UI.WebControls.TextBox, _
                                                      ByVal Other2Type As String, ByVal TxtOther3 As System.Web.UI.WebControls.TextBox, _
                                                      ByVal Other3Type As String, ByVal str_cTablename As String)
        Dim Command As OleDbCommand = Nothing
        Dim DR As OleDbDataReader = Nothing
        Try

            'GET DECORATION INFO FROM DB AND PUT IN LABEL CAPTIONS
            Command = New OleDbCommand(sSQL, CType(Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            DR = Command.ExecuteReader()

            If DR.HasRows = True Then
                ' Every row overwrites the three boxes, so the last row read wins. A type string
                ' not listed leaves that box unchanged.
                Do While DR.Read() = True
                    Select Case Other1Type
                        Case "String", "Text", ""
                            ' Concatenating with "" turns a DBNull field into an empty string.
                            TxtOther1.Text = DR("Other1") & ""
                        Case "Numeric"
                            ' Numeric, Date and Currency values are shown only while CustomLabel
                            ' still records that same type for the field. Otherwise the box is
                            ' cleared. This costs one extra query per field per row.
                            TxtOther1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & Replace(str_cTablename, "'", "''") & "' and cFieldName='Other1'", CType(Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection)).ToString = "Numeric", DR("Other1") & "", "")
                        Case "Date"
                            TxtOther1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & Replace(str_cTablename, "'", "''") & "' and cFieldName='Other1'", CType(Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection)).ToString = "Date", DR("Other1") & "", "")
                        Case "Currency"
                            TxtOther1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & Replace(str_cTablename, "'", "''") & "' and cFieldName='Other1'", CType(Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection)).ToString = "Currency", DR("Other1") & "", "")
                    End Select

                    Select Case Other2Type
                        Case "String", "Text", ""
                            TxtOther2.Text = DR("Other2") & ""
                        Case "Numeric"
                            TxtOther2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & Replace(str_cTablename, "'", "''") & "' and cFieldName='Other2'", CType(Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection)).ToString = "Numeric", DR("Other2") & "", "")
                        Case "Date"
                            TxtOther2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & Replace(str_cTablename, "'", "''") & "' and cFieldName='Other2'", CType(Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection)).ToString = "Date", DR("Other2") & "", "")
                        Case "Currency"
                            TxtOther2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & Replace(str_cTablename, "'", "''") & "' and cFieldName='Other2'", CType(Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection)).ToString = "Currency", DR("Other2") & "", "")
                    End Select

                    Select Case Other3Type
                        Case "String", "Text", ""
                            TxtOther3.Text = DR("Other3") & ""
                        Case "Numeric"
                            TxtOther3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & Replace(str_cTablename, "'", "''") & "' and cFieldName='Other3'", CType(Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection)).ToString = "Numeric", DR("Other3") & "", "")
                        Case "Date"
                            TxtOther3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & Replace(str_cTablename, "'", "''") & "' and cFieldName='Other3'", CType(Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection)).ToString = "Date", DR("Other3") & "", "")
                        Case "Currency"
                            TxtOther3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & Replace(str_cTablename, "'", "''") & "' and cFieldName='Other3'", CType(Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection)).ToString = "Currency", DR("Other3") & "", "")
                    End Select
                Loop
            End If

            ' The reader is set to Nothing after closing so the Finally block does not close it
            ' again. That block closes it only when an exception left it open.
            DR.Close()
            DR = Nothing

        Catch ex As Exception
            Throw
        Finally
            If Not DR Is Nothing Then
                DR.Close()
                DR = Nothing
            End If
            Command = Nothing
            sSQL = Nothing
        End Try
    End Sub

#End Region
#Region "Collapsible Panel Function"

    '******************************************************************
    'FUNCTION: gp_HandleCollapsible_Panel
    'ARGUMENTS:     ByVal ExpandBtnPressed as LinkButton - Application
    '               Button To Expand Or Collapse A Panel
    '               ByVal PanelID as Panel - Panel Being Expanded Or
    '               Being Collapsed
    '               ByVal BtnCaptionBeforeExpand as String = Caption To
    '               Display Before Panel Is Expanded
    '               ByVal BtnCaptionAfterExpand as String = Caption To
    '               Display After Panel Is Expanded
    'RETURNS:       Nothing
    'DESCRIPTION:   Handles The Caption And Visibility Of A Control
    '******************************************************************
    Public Sub gp_HandleCollapsible_Panel(ByVal ExpandBtnPressed As System.Web.UI.WebControls.LinkButton, ByVal PanelID As System.Web.UI.WebControls.Panel, ByVal BtnCaptionBeforeExpand As String, ByVal BtnCaptionAfterExpand As String)
        ' The caption swaps between the two texts, and visibility then follows the caption rather
        ' than the panel's previous state. If the caption holds neither text, it stays unchanged
        ' and the panel is shown.
        ExpandBtnPressed.Text = IIf(ExpandBtnPressed.Text.Contains(BtnCaptionBeforeExpand) = True, ExpandBtnPressed.Text.Replace(BtnCaptionBeforeExpand, BtnCaptionAfterExpand), ExpandBtnPressed.Text.Replace(BtnCaptionAfterExpand, BtnCaptionBeforeExpand))
        If ExpandBtnPressed.Text.Contains(BtnCaptionBeforeExpand) = True Then
            PanelID.Visible = False
        Else
            PanelID.Visible = True
        End If
    End Sub

#End Region
#Region "Generic Grid Functions"

    Public Function gf_GetGridCellIndex(ByVal pGridView As GridView, ByVal pHeaderText As String) As Integer

    End Function

    ''' <summary>
    ''' Searches for a column in a DataGrid by HeaderText. Returns null if dg.Columns is null, headerText is null, or DataGridColumn is not found.
    ''' </summary>
    ''' <param name="dg">DataGrid</param>
    ''' <param name="headerText">Header text. This is the column name.</param>
    ''' <returns>A DataGridColumn by name. NOTE - Not unique</returns>
    ''' 
    Public Function GetColumnByHeaderText(ByRef dg As System.Web.UI.WebControls.DataGrid, ByVal headerText As String) As System.Web.UI.WebControls.DataGridColumn
        If dg Is Nothing OrElse dg.Columns Is Nothing OrElse headerText Is Nothing Then
            Return Nothing
        End If

        ' Header texts need not be unique, so the first matching column in column order is
        ' returned.
        For Each colutz As System.Web.UI.WebControls.DataGridColumn In dg.Columns
            If colutz.HeaderText = headerText Then
                Return colutz
            End If
        Next
        Return Nothing
    End Function

#End Region
#Region " PROJECT CONTROL SETTING FOR NOT ALLOW TO DELETE Or MODIFY DATA "
    Public Function gf_ProjectControlSetting(ByVal pProjectID As String) As Integer
        'RETURN ZERO IF WE DON'T WANT TO UPDATE OR DELETE DATA, OTHERWISE RETURN ONE

        'Since empty pProjectID can either mean that it is not project record OR project record is not created yet,
        'so to fix it; If it is project record still No project ID Then Then display message at beginning of delete event
        If pProjectID = "" Then
        Else
            ' Doubling single quotes keeps an ID containing a quote inside the SQL string literal.
            Dim lsSQL As String = "SELECT ProjectControlOff FROM Project WHERE ProjectID='" & Replace(pProjectID, "'", "''") & "';"
            Dim llRetValue = gf_ExecuteQueryScalar(lsSQL, CType(Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            ' A missing or null ProjectControlOff is read as 0.
            If llRetValue = "" Or IsDBNull(llRetValue) Then llRetValue = 0

            Try
                ' A value that will not convert to Integer also gives 0.
                Return CInt(llRetValue)
            Catch ex As Exception
                Return 0
            End Try
        End If
    End Function
#End Region

#Region "Security function for Asiggining modules for other users"
    Public Sub fp_GetSecurityForAssignModule(ByVal ModID As Integer, ByVal pCaldFor As String, ByRef pAllowAsign As Boolean)
        'This function Check it is allowed to Assige Modules to other Uesrs or not Security Setting for other Users
        'Parameters:
        '           ModID As Integer  -  cls_User.gsModuleID 
        '           pCaldFor As String -  Calling from function which Page
        '           pAllowAsign As Boolean - Return variable
        'Example:
        '          Call fp_GetSecurityForAssignModule(cls_User.gsModuleID, "SFS", lAllowAsign)
        Dim liLoop As Short
        Dim liIdx As Short
        Dim lsSecuritySetting As String
        Dim laSetting(20) As Byte

        ' Assigning is allowed unless security is on and the slot for the calling page holds 0.
        pAllowAsign = True
        For liLoop = 0 To 20
            laSetting(liLoop) = "1"
        Next liLoop

        'GET SECURITY SETTINGS FOR THIS USER AND GROUP
        lsSecuritySetting = gf_GetSecuritySettings(ModID, Web.HttpContext.Current.Session("gs_UserID"), _
            CType(Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), True, False)
        ' Replace skips overlapping matches, so one pass fills only every other empty field in a
        ' run. Example: "|||" becomes "|1||" after one pass and "|1|1|" after two. Three passes
        ' fill runs of up to seven adjacent empty fields, each read as 1.
        lsSecuritySetting = lsSecuritySetting.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' Only characters at even positions are read, so each setting must be one character
        ' followed by one separator. Example: "1|0|1" gives slots 0, 1 and 2 the values 1, 0 and
        ' 1.
        For liLoop = 0 To Len(Trim(lsSecuritySetting)) - 1 Step 2
            Try
                ' The slot is set to 1 first, so a character that will not convert to Byte leaves
                ' that slot allowed. Past slot 20 the write throws and is swallowed, so only the
                ' first 21 settings are kept.
                laSetting(liIdx) = "1"
            Catch ex As Exception
            End Try
            Try
                laSetting(liIdx) = lsSecuritySetting.Substring(liLoop, 1)
            Catch ex As Exception
            End Try
            liIdx += 1
        Next liLoop

        'SET SECURITY FOR FIELDS
        If HttpContext.Current.Session("gb_SecurityOn") = True Then


            ' Each caller code maps to a fixed slot from 3 to 6. Any other code leaves pAllowAsign
            ' True.
            Select Case pCaldFor

                Case "SFS"

                    If laSetting(3) = 0 Then
                        pAllowAsign = False
                    End If
                Case "EFS"

                    If laSetting(4) = 0 Then
                        pAllowAsign = False
                    End If
                Case "BUDGET"

                    If laSetting(5) = 0 Then
                        pAllowAsign = False
                    End If
                Case "ESTIMATE"

                    If laSetting(6) = 0 Then
                        pAllowAsign = False
                    End If

            End Select
 
        End If
    End Sub
#End Region

End Module
