Imports System.Data
Imports System.Data.OleDb

Partial Public Class Project_ProjectEdit
    Inherits System.Web.UI.Page


    Private Sub fp_RecalcContractAmountsAndPercentages()
        ' Purpose : When a consulting type project is created all the phases have 
        '           a contract amount and a percentage. If the user changes the 
        '           contract amount in the root - recalculate the root and all
        '           of the phases percentages based on that.

        Dim dblNewContractAmt As Double
        Dim dblOldContractAmt As Double
        Dim dblHoursCalc As Double
        Dim rowProject As DataRow
        Dim strSQL As String
        Dim dtProject As DataTable
        Dim daProject As OleDb.OleDbDataAdapter
        Dim astrHierarchy As String()
        Dim dtSubPhases As DataTable
        Dim i As Integer
        Dim intPercentage As Integer

        Try
            ' Get information regarding the selected project
            strSQL = "SELECT * FROM Project where ProjectID = ?"
            dtProject = New DataTable
            daProject = New OleDbDataAdapter(fp_CreateCommand(strSQL, Session("ProjectID").ToString))
            daProject.Fill(dtProject)
            rowProject = dtProject(0)

            ' Get contract amount from hidden variable as it is needed for calcs
            If ContractAmountValue.Value <> "" Then
                dblOldContractAmt = CDbl(ContractAmountValue.Value)
            Else
                dblOldContractAmt = 0
            End If

            ' Get the delta between the original and new con amnts
            dblNewContractAmt = CDbl(txtContractAmt.Text)
            dblHoursCalc = dblNewContractAmt - dblOldContractAmt

            ' Update the root so that the children go to the proper values
            strSQL = "UPDATE Project SET ProjectConAmt=ProjectConAmt +" & gf_CleanNumber(dblHoursCalc)
            strSQL = strSQL & " WHERE ProjectID = ?;"
            Using cmdRoot As OleDbCommand = fp_CreateCommand(strSQL, rowProject.Item("ParentProjectID").ToString)
                cmdRoot.ExecuteNonQuery()
            End Using
            ' Find all the subprojects of the root phase
            astrHierarchy = fp_GetAllSubProjects(rowProject.Item("ParentProjectID")).ToString.Split(Chr(254))

            ' Get the root's contract amount 
            strSQL = "SELECT ProjectConAmt FROM Project WHERE ProjectID=?;"
            Using cmdRootAmt As OleDbCommand = fp_CreateCommand(strSQL, rowProject.Item("ParentProjectID").ToString)
                dblOldContractAmt = CDbl(cmdRootAmt.ExecuteScalar())
            End Using

            If dblOldContractAmt = 0 Then
                ' User cannot multiply by 0 so no amounts can be changed
            Else
                ' For each of the sub phases
                For i = 0 To astrHierarchy.Length - 1
                    dtSubPhases = New DataTable
                    strSQL = "SELECT * FROM Project WHERE ProjectID=?;"
                    Using cmdPhase As OleDbCommand = fp_CreateCommand(strSQL, astrHierarchy(i))
                        Using daPhase As OleDbDataAdapter = New OleDbDataAdapter(cmdPhase)
                            daPhase.Fill(dtSubPhases)
                        End Using
                    End Using

                    ' CHECK FOR NOT TOBE AND AGAINST CONDITIONS
                    If dtSubPhases.Rows(0).Item("ProjectIsPhase") & "" <> "0" AndAlso _
                        dtSubPhases.Rows(0).Item("PhasePercent") & "" <> "0" AndAlso _
                        dtSubPhases.Rows(0).Item("ProjectConType") & "" <> "Hourly" AndAlso _
                        dtSubPhases.Rows(0).Item("ProjectConType") & "" <> "Hourly Not to Exceed" Then

                        ' Find the old percentage of the root
                        intPercentage = (dtSubPhases.Rows(0).Item("ProjectConAmt") / dblOldContractAmt) * 100

                        ' Set up a sql string that will alter the children based on the new parent amount
                        strSQL = "UPDATE Project SET PhasePercent=" & gf_CleanNumber(intPercentage) & " WHERE ProjectID = ?;"
                        Using cmdPercent As OleDbCommand = fp_CreateCommand(strSQL, astrHierarchy(i))
                            cmdPercent.ExecuteNonQuery()
                        End Using
                    End If
                Next

            End If
        Catch exApp As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> alert('Error! Ocurred while saving data.' ); </script>")
        End Try

    End Sub

    Private Function fp_CreateCommand(ByVal strSQL As String, ByVal ParamArray aobjValues As Object()) As OleDbCommand
        Dim cmd As OleDbCommand = New OleDbCommand(strSQL, CType(Session("cnGlobal"), OleDbConnection))
        For Each objValue As Object In aobjValues
            cmd.Parameters.AddWithValue("?", objValue)
        Next
        Return cmd
    End Function
    Private Function fp_GetAllSubProjects( _
           ByVal strRootProject As String)
        ' ************************************************************************************************
        ' Routine:  fp_GetAllSubProjects
        ' Description:  This routine fetches all the subprojects of the selected root project.
        '
        ' Parameters:    strRootProject - Root Project ID
        '
        ' Returns:      The array of all the projects which are subprojects of the selected project.
        '
        ' ************************************************************************************************
        Dim strHierarchy As String
        Dim strSQL As String
        Dim i, x As Integer
        Dim tblTemp As DataTable
        strHierarchy = strRootProject
        strSQL = "Select ProjectID from Project where ParentProjectID = ?"
        tblTemp = New DataTable
        Using cmdSub As OleDbCommand = fp_CreateCommand(strSQL, strRootProject)
            Using daSub As OleDbDataAdapter = New OleDbDataAdapter(cmdSub)
                daSub.Fill(tblTemp)
            End Using
        End Using
        x = tblTemp.Rows.Count
        If x > 0 Then
            For i = 0 To x - 1
                ' we need to call this function recursively as we need to find all levels of subprojects and delimit them with chr(254) which is substituted by | in hmenu to indicate level difference
                strHierarchy = strHierarchy & Chr(254) & fp_GetAllSubProjects(tblTemp.Rows(i).Item("ProjectID"))
            Next
        End If
        fp_GetAllSubProjects = strHierarchy
    End Function

    Private Sub fp_ChangeContAmtForPhases(ByVal strProject As String, ByVal strContractAmountParent As String, ByVal percent As Integer)
        Dim decComputedAmount As Decimal
        Dim i As Integer
        Dim strParentAmount As Decimal
        Dim strSQL As String = ""

        strParentAmount = CDec(strContractAmountParent)

        decComputedAmount = (strParentAmount * percent) / 100
        If decComputedAmount > System.Decimal.Zero Then
            strSQL = "Update Project set ProjectConAmt = " + gf_CleanNumber(System.Convert.ToDouble(decComputedAmount)) + " where ProjectID = ?"
            Using cmdAmt As OleDbCommand = fp_CreateCommand(strSQL, strProject)
                cmdAmt.ExecuteNonQuery()
            End Using

            'must also update labor and expense contract amount to make the math work...
            Try
                strSQL = "SELECT ContractExpAmount FROM Project WHERE ProjectID = ?;"
                Dim strExpAmount As String
                Using cmdExp As OleDbCommand = fp_CreateCommand(strSQL, strProject)
                    strExpAmount = System.Convert.ToString(cmdExp.ExecuteScalar())
                End Using
                If strExpAmount = "" Then strExpAmount = "0"
                Dim strLabourAmount As String = decComputedAmount - CDec(strExpAmount)
                strSQL = "UPDATE Project SET ContractLaborAmount = " + gf_CleanNumber(System.Convert.ToDouble(CDec(strLabourAmount))) + ","
                strSQL = strSQL + "ContractExpAmount = " + gf_CleanNumber(System.Convert.ToDouble(CDec(strExpAmount))) + " "
                strSQL = strSQL + "WHERE ProjectID = ?;"
                Using cmdLabour As OleDbCommand = fp_CreateCommand(strSQL, strProject)
                    cmdLabour.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                Throw
            End Try


            strSQL = "SELECT * FROM Project where ParentProjectID = ? and PhasePercent IS NOT NULL"
            Dim dt As DataTable = New DataTable
            Dim da As OleDb.OleDbDataAdapter = New OleDbDataAdapter(fp_CreateCommand(strSQL, strProject))
            Try
                da.Fill(dt)

                If dt.Rows.Count > 0 Then
                    For i = 0 To dt.Rows.Count - 1
                        fp_ChangeContAmtForPhases(dt.Rows(i).Item("ProjectID"), CStr(strParentAmount), CInt(dt.Rows(i).Item("PhasePercent")))
                    Next
                End If

            Catch ex As Exception
                Throw
            Finally
                da.Dispose()
                dt.Dispose()
            End Try
        End If
    End Sub


    Private Sub fp_UpdatetProjectPhasesCustInvNo(ByVal ls_HierarcyData As String)
        ' Dimension variables.
        Dim ls_SQL As String

        ' Initialize variables.
        ls_SQL = "UPDATE Project SET "
        ls_SQL = ls_SQL & "UseCustomInvNum = " & CType(chkCustInvoiceNo.Checked, Integer) & ","
        ls_SQL = ls_SQL & gf_AppendSQLUpdateString("InvNum", txtLastInvNo.Text, "String", "JET") & ","
        ls_SQL = ls_SQL & gf_AppendSQLUpdateString("InvPrefix", txtLastInvNoPrefix.Text, "String", "JET") & ","
        ls_SQL = ls_SQL & gf_AppendSQLUpdateString("InvPostFix", txtLastInvNoSuffix.Text, "String", "JET") & ""

        ' Finalize SQL statement.
        ls_SQL = ls_SQL & " WHERE ProjectID IN (" & ls_HierarcyData & ");"

        ' Execute SQL statement.
        Try
            Dim Cmd As OleDbCommand = New OleDbCommand(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
            Cmd.ExecuteNonQuery()
        Catch exp As Exception
            ' Do nothing since this function is being called when project is updated
            ' and it should not be halted if update to subproject throws an erro
        Finally
        End Try
    End Sub

    Private Sub fp_UpdatetProjectPhasesStatus(ByVal ls_HierarcyData As String)
        ' Dimension variables.
        Dim ls_SQL As String

        ' Initialize variables.
        ls_SQL = "UPDATE Project SET "
        ls_SQL = ls_SQL & "ProjectStatus = ?"

        ' Finalize SQL statement.
        ls_SQL = ls_SQL & " WHERE ProjectID IN (" & ls_HierarcyData & ");"

        ' Execute SQL statement.
        Try
            Dim Cmd As OleDbCommand = New OleDbCommand(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
            Cmd.Parameters.AddWithValue("@ProjectStatus", cmbStatus.SelectedValue)
            Cmd.ExecuteNonQuery()
        Catch exp As Exception
            ' Do nothing since this function is being called when project is updated
            ' and it should not be halted if update to subproject throws an erro
        Finally
        End Try
    End Sub
    Private Sub fp_InsertProjectJournalEntery()
        ' Purpose : This routine performs SQL inserts on the ProjectJournal
        '           table to keep track of changes made to the project.

        Dim strSQL As String
        Dim strNewID As String
        Dim guidNew As Guid
        Dim strNotes As String

        ' Initializing the variables
        strSQL = String.Empty

        ' Construct INSERT statement and insert record
        guidNew = Guid.NewGuid()
        strNewID = guidNew.ToString()
        strSQL = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
        strSQL = strSQL & "LinkID,LastUpdated) VALUES("
        ' JournalID - {guid {guid}},
        If UCase(Session("gs_DataProvider")) = "JET" Then
            strSQL = strSQL & " {guid {" & strNewID & "}},"
        Else
            strSQL = strSQL & " '{" & strNewID & "}',"
        End If
        ' ProjectID
        strSQL = strSQL & Session("ProjectID").ToString.Trim & ","

        ' JDate
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            strSQL = strSQL & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "','"
        Else
            strSQL = strSQL & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#,'"
        End If

        ' EmployeeID
        strSQL = strSQL & txtMangr.Text.Trim.Replace("'", "''") & "','"
        ' Notes
        strNotes = "Contract Amount Modified from " + hdnPrevContractAmtValue.Value + " to " + txtContractAmt.Text.Trim
        strSQL = strSQL & strNotes.Replace("'", "''") & "',"
        ' Status
        strSQL = strSQL & CType(True, Integer) & ","
        ' JType
        strSQL = strSQL & 4 & ",'"
        ' LinkID
        strSQL = strSQL & 0 & "',"
        ' LastUpdated
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            strSQL = strSQL & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "')"
        Else
            strSQL = strSQL & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#)"
        End If

        ' Execute SQL statement.
        gf_ExecuteQuery(Session("cnGlobal"), strSQL)

        ' Write to Event Log File
        WriteToEventLogFile(Session("gs_UserID").ToString(), "Project Journal", "New", Session("ProjectID").ToString.Trim)
    End Sub

    Private Sub fp_MarkTEasBillable(ByVal blnBillable As Boolean)
        Dim strSQL As String

        strSQL = String.Empty

        If blnBillable = True Then
            strSQL = "UPDATE TimeEntry SET TEBill = -1 WHERE ((ProjectID = ?"
            strSQL = strSQL & ") AND (TEBill = 0) "
            strSQL = strSQL & " AND (ActivityID IN (SELECT ActivityID FROM "
            strSQL = strSQL & "Activity WHERE ActivityBillable = -1)));"
        ElseIf blnBillable = False Then
            strSQL = "UPDATE TimeEntry SET TEBill = 0 WHERE ((ProjectID = ?"
            strSQL = strSQL & ") AND (TEBill = -1));"
        End If

        Try
            Using cmd As OleDbCommand = fp_CreateCommand(strSQL, Session("ProjectID").ToString)
                cmd.ExecuteNonQuery()
            End Using
        Catch exp As Exception
            Throw
        End Try
    End Sub

    Private Sub fp_UpdatedClientID()
        Dim strSQL As String
        Dim oleCom As OleDbCommand
        Dim oleTrans As System.Data.Common.DbTransaction = CType(Session("cnGlobal"), OleDbConnection).BeginTransaction()

        Try
            ' Update to the TransactionTable Table.
            strSQL = "UPDATE TransactionTable SET TransactionTable.ClientID = ? "
            strSQL = strSQL + ("WHERE TransactionTable.ProjectID = ?;")
            oleCom = New OleDbCommand(strSQL, CType(Session("cnGlobal"), OleDbConnection))
            oleCom.Transaction = oleTrans
            oleCom.Parameters.AddWithValue("@ClientID", txtClientAjax.Text)
            oleCom.Parameters.AddWithValue("@ProjectID", Session("ProjectID").ToString)
            oleCom.ExecuteNonQuery()
            ' Update to the Project Table.
            strSQL = "UPDATE Project SET Project.CliConID = ?,Project.ClientID=? "
            strSQL = strSQL + ("WHERE Project.ProjectID = ?;")
            oleCom = New OleDbCommand(strSQL, CType(Session("cnGlobal"), OleDbConnection))
            oleCom.Transaction = oleTrans
            oleCom.Parameters.AddWithValue("@CliConID", txtClientAjax.Text)
            oleCom.Parameters.AddWithValue("@ClientID", txtClientAjax.Text)
            oleCom.Parameters.AddWithValue("@ProjectID", Session("ProjectID").ToString)
            oleCom.ExecuteNonQuery()
            ' Update to the Payment Table.
            strSQL = "UPDATE Payment SET Payment.ClientID = ? "
            strSQL = strSQL & "WHERE Payment.PayID IN "
            strSQL = strSQL & "(SELECT TransactionTable.PayID FROM TransactionTable WHERE "
            strSQL = strSQL + ("TransactionTable.ProjectID = ?);")
            oleCom = New OleDbCommand(strSQL, CType(Session("cnGlobal"), OleDbConnection))
            oleCom.Transaction = oleTrans
            oleCom.Parameters.AddWithValue("@ClientID", txtClientAjax.Text)
            oleCom.Parameters.AddWithValue("@ProjectID", Session("ProjectID").ToString)
            oleCom.ExecuteNonQuery()
            oleTrans.Commit()
        Catch ex As Exception
            oleTrans.Rollback()
            Throw
        Finally
            oleTrans.Dispose()
        End Try

    End Sub
End Class
