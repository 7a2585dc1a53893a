' Prepares the Estimate Details Crystal report for the Estimate page. It resolves the report path
' from session settings and, when security is on, checks report rights in the ReportList and
' ReportControl tables. It then loads the file into crReportDocument and gives it database logon
' details. Next it normalizes the record selection formula and copies session values (phone mask,
' user ID, custom labels, decimal places) into formula fields the report defines. Finally it keeps
' the document in session for e-mailing and registers the client e-mail script. All inputs come
' from Session, and Label1 is where errors are shown to the user.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Diagnostics
Imports System.Math
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI.WebControls

Partial Public Class Estimate
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns True once the report is loaded, connected and has its formulas set. Every False
    ''' return except the project-reports check first makes Label1 visible with a message.
    ''' </summary>
    Private Function InitCrystalViewer2() As Boolean

        Dim s_FileDesc As String = String.Empty

        Dim s_SavedDate1F1 As String = String.Empty
        Dim s_SavedDate2F1 As String = String.Empty
        Dim s_SavedDate1F2 As String = String.Empty
        Dim s_SavedDate2F2 As String = String.Empty


        Dim s_ReportGroups As String = String.Empty
        Dim s_ReportFilters As String = String.Empty
        Dim s_QF As String = String.Empty

        Dim s_ParentReportName As String
        Dim parent_found As String

        Try
            Dim crtableLogoninfos As New TableLogOnInfos
            Dim crtableLogoninfo As New TableLogOnInfo
            Dim crConnectionInfo As New ConnectionInfo

            s_FileDesc = "Estimate Details"
            s_ReportGroups = ""

            s_SavedDate1F1 = Session("DateFilter1a")
            s_SavedDate2F1 = Session("DateFilter1b")
            s_SavedDate1F2 = Session("DateFilter2a")
            s_SavedDate2F2 = Session("DateFilter2b")

            s_QF = "#"

            s_ReportFilters = ""
            s_ReportGroups = ""

            ' s_FileDesc is always "Estimate Details" here, so this case always runs. Both
            ' provider branches build the same path through GetCorrectPath.
            Select Case s_FileDesc
                Case "Estimate Details"

                    If Session("giProjectReports") = True Then
                        If Session("gs_DataProvider") <> "JET" Then
                            Session("s_FileNameEst") = GetCorrectPath(Session("ReportsPath") & "\", "\Estimate Details.rpt")
                        Else
                            Session("s_FileNameEst") = GetCorrectPath(Session("ReportsPath") & "\", "\Estimate Details.rpt")
                        End If
                    Else
                        ' Leaves without touching Label1 when the project-reports session flag is
                        ' not True.
                        Return False
                    End If
            End Select

            ' Additional set up for the crystal viewer
            Dim s_FileNameAfterStrip As String
            s_FileNameAfterStrip = Session("s_FileNameEst")

            ' Keeps only the text after the last backslash, e.g. "Reports\Estimate Details.rpt"
            ' gives "Estimate Details.rpt". With no backslash, LastIndexOf returns -1, so +1 gives
            ' 0 and the whole string is kept.
            s_FileNameAfterStrip = s_FileNameAfterStrip.Substring((s_FileNameAfterStrip.LastIndexOf("\") + 1))


            ' this is some extra code for the 99% of the customers that dont have security on or do have security but 
            ' dont bother to put reporst in the Reportlist table
            ' dont change it.

            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ' Runs only when security is on and the user ID, compared in upper case, is not
                ' SUPERVISOR.
                Dim s_sql As String
                Dim CHECKCOUNT As String

                ' Counts ReportControl rows that link this user to this report file name. Single
                ' quotes are doubled so the values stay inside their SQL string literals.
                s_sql = "SELECT Count(ReportControl.EmployeeID) AS CountOfEmployeeID "
                s_sql = s_sql & "FROM ReportList INNER JOIN ReportControl ON ReportList.ReportID = ReportControl.ReportID "
                s_sql = s_sql + "WHERE (((ReportControl.EmployeeID)='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (ReportList.ReportFileName = '" & Replace(s_FileNameAfterStrip, "'", "''") & "'));"
                CHECKCOUNT = gf_ExecuteQueryScalar(s_sql, Session("cnGlobal"))

                ' A result of "0" or an empty result lets the run continue. Any other count shows
                ' the permission message with the full path and returns False.
                If CHECKCOUNT = "0" Or CHECKCOUNT = "" Then
                Else
                    Label1.Visible = True

                    Label1.Text = "You do not have permission to run this report." & Session("s_FileNameEst") & "<BR><BR>"

                    Return False

                End If
            End If


            '-----------------------------------
            'Get the parent report Name
            Dim s_Sql_parent As String
            ' parent_found holds the ReportName for this file and is used only at the end, as the
            ' title passed to the e-mail script.
            s_Sql_parent = "SELECT ReportName FROM ReportList WHERE ReportFileName = '" & Replace(s_FileNameAfterStrip, "'", "''") & "';"
            parent_found = gf_ExecuteQueryScalar(s_Sql_parent, Session("cnGlobal"))

            Try
                ' Has its own Try so a failed load reports the path plus the exception message,
                ' stack trace and source, then returns False before any connection setup.
                Me.crReportDocument.Load(Session("s_FileNameEst"))
            Catch ex As Exception
                Label1.Visible = True

                Label1.Text = "There was a problem processing this report." & Session("s_FileNameEst") & "<BR><BR>"

                Label1.Text = Label1.Text & ex.Message & "<BR><BR>" & ex.StackTrace & "<BR><BR>" & ex.Source

                Return False
            End Try

            ' SQL and every other non-JET provider go through Use_in_proc_RAS with the same
            ' arguments. Only JET takes the per-table logon path below.
            If Session("gs_DataProvider") = "SQL" Then
                Use_in_proc_RAS(crReportDocument, "")
            Else
                If Session("gs_DataProvider") <> "JET" Then
                    Use_in_proc_RAS(crReportDocument, "")
                Else

                    Dim CrTables As CrystalDecisions.CrystalReports.Engine.Tables
                    Dim CrTable As CrystalDecisions.CrystalReports.Engine.Table

                    ' One ConnectionInfo is shared by all tables. Its server name is the DBName
                    ' value from the settings file path held in session.
                    crConnectionInfo.ServerName = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DBName", Session("gs_SettingPath"))
                    crConnectionInfo.Password = Chr(10) + Session("Password")

                    CrTables = crReportDocument.Database.Tables
                    ' Each table's current LogOnInfo gets the shared ConnectionInfo and is then
                    ' applied back to the table with ApplyLogOnInfo.
                    For Each CrTable In CrTables

                        crtableLogoninfo = CrTable.LogOnInfo

                        crtableLogoninfo.ConnectionInfo = crConnectionInfo


                        CrTable.ApplyLogOnInfo(crtableLogoninfo)
                    Next
                End If
            End If
        Catch ex As Exception
            ' Catches anything thrown from the path lookup through the logon setup and shows the
            ' same message format as a failed load.
            Label1.Visible = True

            Label1.Text = "There was a problem processing this report." & Session("s_FileNameEst") & "<BR><BR>"

            Label1.Text = Label1.Text & ex.Message & "<BR><BR>" & ex.StackTrace & "<BR><BR>" & ex.Source

            Return False
        End Try

        ' Errors from path lookup, rights query or logon setup show a message and return False
        ' above. A failed load has already returned False.
        s_ReportFilters = crReportDocument.RecordSelectionFormula.ToString

        ' Each non-empty part is trimmed and wrapped in parentheses unless it already starts with
        ' "(". For example "x = 1" becomes "(x = 1)", while "(a) and (b)" is left as it is.
        If s_ReportFilters <> "" And s_ReportGroups <> "" Then
            If s_ReportFilters <> "" Then
                s_ReportFilters = s_ReportFilters.Trim
                If s_ReportFilters.StartsWith("(") Then
                    'do nothing
                Else
                    s_ReportFilters = "(" & s_ReportFilters & ")"
                End If
            End If
            If s_ReportGroups <> "" Then
                s_ReportGroups = s_ReportGroups.Trim
                If s_ReportGroups.StartsWith("(") Then
                    'do nothing
                Else
                    s_ReportGroups = "(" & s_ReportGroups & ")"
                End If
            End If
            crReportDocument.RecordSelectionFormula = s_ReportGroups
        End If

        ' With only a selection formula present, the wrapped formula is written back to the
        ' report.
        If s_ReportFilters <> "" And s_ReportGroups = "" Then
            If s_ReportFilters <> "" Then
                s_ReportFilters = s_ReportFilters.Trim
                If s_ReportFilters.StartsWith("(") Then
                    'do nothing
                Else
                    s_ReportFilters = "(" & s_ReportFilters & ")"
                End If
            End If
            crReportDocument.RecordSelectionFormula = s_ReportFilters
        End If

        ' With only groups present, the wrapped group text becomes the selection formula.
        If s_ReportFilters = "" And s_ReportGroups <> "" Then
            If s_ReportGroups <> "" Then
                s_ReportGroups = s_ReportGroups.Trim
                If s_ReportGroups.StartsWith("(") Then
                    'do nothing
                Else
                    s_ReportGroups = "(" & s_ReportGroups & ")"
                End If
            End If
            crReportDocument.RecordSelectionFormula = s_ReportGroups
        End If


        ' Any failure in the phone-mask lookup or assignment is swallowed, so the report still
        ' runs without that formula.
        Try

            ''''''''''''''''''''Pass formulae


            Dim s_SQL As String = "SELECT cFieldMask FROM CustomLabel WHERE (cTableName = 'Company') AND (cFieldName = 'PHONE');"
            Dim s_PhoneFormat As String = gf_ExecuteQueryScalar(s_SQL, Session("cnGlobal"))

            If s_PhoneFormat <> "" Then
                ' Turns the stored mask into the report's placeholder form, e.g. "(999) 999-9999"
                ' becomes "(xxx) xxx-xxxx". Below it is wrapped in double quotes as a Crystal
                ' string literal.
                s_PhoneFormat = s_PhoneFormat.Replace("9", "x")

                ' Formula fields are set only when ChkFieldinReport returns True for that name.
                Dim b_PhoneFieldExists As Boolean = ChkFieldinReport("PHONEFORMAT")
                If b_PhoneFieldExists = True Then
                    crReportDocument.DataDefinition.FormulaFields("PHONEFORMAT").Text = """" & s_PhoneFormat & """" 'phone format
                End If
            End If
        Catch eXX As Exception
        End Try

        ' The user ID goes in as a double-quoted Crystal string literal.
        If ChkFieldinReport("GS_USERID") = True Then
            Dim CUSTOMLABEL As String = "'" + Session("gs_Project_CusLabels_0") + "'"
            crReportDocument.DataDefinition.FormulaFields("GS_USERID").Text = """" & Session("gs_UserID") & """"
        End If

        If ChkFieldinReport("GS_USERID") = True Then

            crReportDocument.DataDefinition.FormulaFields("GS_USERID").Text = """" & Session("gs_UserID") & """"
        End If

        ' Gets the fp_MakeFilterString text of the groups when groups exist, and otherwise an
        ' empty quoted string.
        If ChkFieldinReport("BRINOMEX_FILTERS") = True Then

            Dim s_TheseFilters As String
            If s_ReportGroups <> "" Then
                s_TheseFilters = fp_MakeFilterString(s_ReportGroups)
            Else
                s_TheseFilters = ""
            End If
            crReportDocument.DataDefinition.FormulaFields("BRINOMEX_FILTERS").Text = """" & s_TheseFilters & """"

        End If

        ' Each custom label is pushed only when it differs from its default word and the report
        ' has the matching formula. The value is wrapped in single quotes, e.g. "Job" becomes
        ' 'Job'.
        If Session("gs_Project_CusLabels_0") <> "Project" Then
            If ChkFieldinReport("Label_Project") = True Then
                Dim CUSTOMLABEL As String = "'" + Session("gs_Project_CusLabels_0") + "'"
                crReportDocument.DataDefinition.FormulaFields("Label_Project").Text = CUSTOMLABEL
            End If
        End If
        '4
        If Session("gs_Employee_CusLabels_0") <> "Employee" Then
            If ChkFieldinReport("Label_Employee") = True Then
                Dim CUSTOMLABEL As String = "'" + Session("gs_Employee_CusLabels_0") + "'"
                crReportDocument.DataDefinition.FormulaFields("Label_Employee").Text = CUSTOMLABEL
            End If
        End If
        '5
        If Session("Client_CustomLabel") <> "Client" Then
            If ChkFieldinReport("Label_Client") = True Then
                Dim CUSTOMLABEL As String = "'" + Session("Client_CustomLabel") + "'"
                crReportDocument.DataDefinition.FormulaFields("Label_Client").Text = CUSTOMLABEL
            End If
        End If
        '6
        If Session("Activity_CustomLabel") <> "Activity" Then
            If ChkFieldinReport("Label_Activity") = True Then
                Dim CUSTOMLABEL As String = "'" + Session("Activity_CustomLabel") + "'"
                crReportDocument.DataDefinition.FormulaFields("Label_Activity").Text = CUSTOMLABEL
            End If
        End If

        '7
        If Session("EC_CustomLabel") <> "Expense" Then
            If ChkFieldinReport("Label_Expense_Code") = True Then
                Dim CUSTOMLABEL As String = "'" + Session("EC_CustomLabel") + "'"
                crReportDocument.DataDefinition.FormulaFields("Label_Expense_Code").Text = CUSTOMLABEL
            End If
        End If

        '8
        If Session("gs_DefaultGENCOMP") <> "GEN:COMP" Then
            If ChkFieldinReport("CUSTOM_GENCOMP") = True Then
                Dim CUSTOMLABEL As String = "'" + Session("gs_DefaultGENCOMP") + "'"
                crReportDocument.DataDefinition.FormulaFields("CUSTOM_GENCOMP").Text = CUSTOMLABEL
            End If
        End If
        '9
        If Session("gs_DefaultGENHOL") <> "GEN:HOL" Then
            If ChkFieldinReport("CUSTOM_GENHOL") = True Then
                Dim CUSTOMLABEL As String = "'" + Session("gs_DefaultGENHOL") + "'"
                crReportDocument.DataDefinition.FormulaFields("CUSTOM_GENHOL").Text = CUSTOMLABEL
            End If
        End If
        '10
        If Session("gs_DefaultGENSICK") <> "GEN:SICK" Then
            If ChkFieldinReport("CUSTOM_GENSICK") = True Then
                Dim CUSTOMLABEL As String = "'" + Session("gs_DefaultGENSICK") + "'"
                crReportDocument.DataDefinition.FormulaFields("CUSTOM_GENSICK").Text = CUSTOMLABEL
            End If
        End If

        If Session("gs_DefaultGENVAC") <> "GEN:VAC" Then
            If ChkFieldinReport("CUSTOM_GENVAC") = True Then
                Dim CUSTOMLABEL As String = "'" + Session("gs_DefaultGENVAC") + "'"
                crReportDocument.DataDefinition.FormulaFields("CUSTOM_GENVAC").Text = CUSTOMLABEL
            End If
        End If

        '11
        If Session("No_Decimals") <> 2 Then
            ' Only a decimal count other than 2 is written. The Integer is converted to formula
            ' text, e.g. 3 becomes "3".
            If ChkFieldinReport("NumOfDecPlaces") = True Then
                Dim int_dec As Integer = Session("No_Decimals")
                crReportDocument.DataDefinition.FormulaFields("NumOfDecPlaces").Text = int_dec 'decimal places
            End If
        End If
        '-----------------------------------------
        If crReportDocument.FileName <> "" Then
            ' When the loaded document has a FileName, its name after the last backslash is kept
            ' and the document is stored as RptInEmail. Otherwise both come from the
            ' ReportDocument held in session under "currentReport".
            s_ParentReportName = crReportDocument.FileName.Substring((crReportDocument.FileName.LastIndexOf("\") + 1))
            Session("RptInEmail") = crReportDocument
        Else
            s_ParentReportName = DirectCast(HttpContext.Current.Session("currentReport"), CrystalDecisions.CrystalReports.Engine.ReportDocument).FileName.Substring((DirectCast(HttpContext.Current.Session("currentReport"), CrystalDecisions.CrystalReports.Engine.ReportDocument).FileName.LastIndexOf("\") + 1))

            Session("RptInEmail") = DirectCast(HttpContext.Current.Session("currentReport"), CrystalDecisions.CrystalReports.Engine.ReportDocument)
        End If

        '-------------------------------------------------------
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert Message", "<script language=Javascript>OpenEmail_Estimate('ListEmail','" & HttpUtility.JavaScriptStringEncode(parent_found) & "','Estimate Details',0);</script>")
        ' Reaching here means the report is ready. The script registered just above opens the
        ' e-mail dialog with the looked-up ReportName, encoded so quotes in it cannot end the
        ' JavaScript string.
        Return True

    End Function

End Class
