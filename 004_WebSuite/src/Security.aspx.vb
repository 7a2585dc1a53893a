' Builds the permission rows of the security screen's access-rights grid, one module per call. The
' module name selects a fixed, ordered list of captions, many of which include company custom
' labels read from Session, and three branches also query custom field captions through
' gf_ExecuteQueryScalar. In each matched branch the flag string is replaced for the supervisor
' account or else padded when short. Each caption is then paired with the flag at its position,
' shifted by one when the module ID is 0. Rows go into the page-level table f_DtAccessName, which
' nothing here clears, and BindGrid rebinds it after every call that succeeds.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Globalization
Imports CrystalDecisions.CrystalReports.Engine
Imports WebSuite.Authentication

Partial Public Class Security
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Adds one grid row per permission of a single module to f_DtAccessName, then rebinds the
    ''' grid. pSettingValue is a "|"-separated list of one-character 0/1 flags. Entry i gives the
    ''' state of caption i, or entry i+1 when pModID is 0. Rows are appended to whatever the table
    ''' already holds, so calling this once per module builds one combined list. Any exception ends
    ''' the call in the Catch, which shows the screen's error alert: rows added so far stay in the
    ''' table and the rebind is skipped.
    ''' </summary>
    Private Sub fp_CreateAccessSettings(ByVal pModID As String, ByVal pModName As String, Optional ByVal pSettingValue As String = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|")
        ' Holds the row being filled on each pass of the caption loop. Every pass gets a fresh row
        ' from f_DtAccessName.NewRow, so the row always has that table's column layout, and no
        ' value carries over from the previous caption.
        Dim lRowN As DataRow
        ' Zero-based caption index, running from 0 to the caption count minus one. The flag for
        ' caption lCount is read at entry lCount + lLocate of the split setting string, so this
        ' one counter drives both lists.
        Dim lCount As Integer
        ' Offset into the flag list, 1 or 0; it is set after the Select from pModID.
        Dim lLocate As Int16

        'For Data Maint Part(standard part)
        Dim lName As String
        ' Receives the module's captions joined by ";". The split of this string decides both how
        ' many rows are added and how many flags are read, so its item count is the real contract
        ' between a Case and the padding target beside it.
        Dim lCaption As String

        ' Every failure below ends in the single Catch at the bottom, so a failing call never
        ' raises an error to its caller. This covers a missing Session label, a failed database
        ' lookup, a non-numeric module ID and a flag index past the end of the list.
        Try
            ' Starting empty means a module name that matches no Case still reaches the row loop.
            ' "".Split gives one empty item, so one blank caption row is added and one flag is
            ' read for it.
            lCaption = String.Empty
            lName = String.Empty
            lName = pModID

            ' Case expressions are evaluated top to bottom and the first match wins. Many of them
            ' are custom labels from Session. If a company gives a module a label equal to a fixed
            ' name lower down, or to another label, the earlier Case takes it, so reordering Cases
            ' changes which captions a name gets. A missing Session entry makes .ToString throw
            ' once evaluation reaches it, ending the call with no rows added.
            Select Case pModName.Trim
                ' Both sides are trimmed before they are compared, so stray spaces around the
                ' stored Activity label or the passed module name do not stop the match.
                Case Session("Activity_CustomLabel").ToString.Trim     'Activity
                    ' The ";"-separated items line up with flag positions in saved settings.
                    ' Inserting a caption mid-list moves every later caption onto a different
                    ' saved flag, so new rights go at the end.
                    lCaption = "01. Allow Read; 02. Allow Update; 03. Allow Delete;" & _
                             "04. Allow Add New; 05. Allow Print;" & _
                             "06. " & Session("Activity_CustomLabel") & " Group Read;" & _
                             "07. " & Session("Activity_CustomLabel") & " Group Update;08. Allow Group Delete;" & _
                             "09. " & Session("Activity_CustomLabel") & " Group Add New;10. Allow Group Print;" & _
                             "11. Access to BR and CR;12. Disable " & Session("gs_Employee_CusLabels_0") & " Control"
                    ' For the supervisor account the flags are replaced outright, whatever the
                    ' caller passed, so its rights shown here never come from pSettingValue. The
                    ' text is trimmed and upper-cased first, so " supervisor" matches too.
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Twelve entries, one for each Activity caption. This is the same count
                        ' that the 24-character padding target gives a shorter saved string, so a
                        ' supervisor and a fully padded employee see rows of the same length.
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|"
                    Else
                        ' A short saved string is padded so every caption has a flag, and missing
                        ' entries default to "1" (on). The threshold counts two characters per
                        ' entry: 24 = 12 entries of "n|". For example, "0|1|" (4 characters)
                        ' becomes "0|1|" followed by ten "1|", 24 characters in all. A longer
                        ' string is left as it is and its extra entries are not read. The count
                        ' holds only while each flag is a single character.
                        If pSettingValue.Length < 24 Then
                            ' The outer If and this loop test the same bound, so a saved string of
                            ' 24 characters or more skips both and is used as it stands. An empty
                            ' string passes through the loop twelve times and comes out as twelve
                            ' "1" entries.
                            Do While pSettingValue.Length < 24
                                ' Each pass appends one "on" entry with its separator, keeping the
                                ' "n|" form that the split in the row loop expects.
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                    ' Only this module stores its setting string in ViewState. It is written after
                    ' the padding or the supervisor override, so it holds exactly the flags the
                    ' grid rows are built from.
                    ViewState("lsPrevSettingsRightGrid") = pSettingValue

                ' A fixed module name, not a custom label, so only this exact text matches. It is
                ' tested only after the trimmed Activity label has failed to match.
                Case "Billing Schedule"
                    ' Seven captions. Caption 05 reads the employee label through ToString.Trim
                    ' and appends "s", while caption 06 joins the raw Session value with &. A
                    ' Session value joined only with & becomes empty text when the entry is
                    ' missing, whereas one followed by ToString throws.
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;05. Allow access to data of all " + Session("gs_Employee_CusLabels_0").ToString.Trim + "s" + ";06. Disable " & Session("gs_Employee_CusLabels_0") & " Control;07. Allow Edit Billed"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Seven entries for seven captions, matching the 14-character padding
                        ' target below.
                        pSettingValue = "1|1|1|1|1|1|1|"
                    Else
                        ' 14 = 7 entries, one per caption; "1|0|" pads to "1|0|1|1|1|1|1|".
                        If pSettingValue.Length < 14 Then
                            Do While pSettingValue.Length < 14
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Three captions, so the padding target is 6 characters. For example, a saved "0|"
                ' gains two "1|" entries and becomes "0|1|1|", which leaves only Allow Read off.
                Case "Archive"
                    lCaption = "01. Allow Read;02. Allow Archive;03. Allow Restore"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Three entries, one each for Read, Archive and Restore.
                        pSettingValue = "1|1|1|"
                    Else
                        If pSettingValue.Length < 6 Then
                            Do While pSettingValue.Length < 6
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If
                ' Select Case compares whole strings, so "Billing Schedule" above and "Billing"
                ' here never catch each other's names.
                Case "Billing"
                    ' Thirteen captions; the threshold below is 26 = 13 entries.
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow to Bill;04. View Time Details;05. Allow Billing of Other Manager's Projects;06. View Expense Details;07. Update / Clear Memo;08. Allow Print / Process;09. Allow Print Reports;10. Allow Apply Retainer;11. Allow Apply Disc;12. Allow to Create Draft Invoices;13. Disable " & Session("gs_Employee_CusLabels_0") & " Control"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    Else
                        ' A saved "1|1|1|" (6 characters) gains ten more entries to reach 26, so
                        ' captions 04 to 13 default to on.
                        If pSettingValue.Length < 26 Then
                            Do While pSettingValue.Length < 26
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' The Budget and Estimate branches share a nine-caption shape, with the label
                ' placed in captions 03, 05 and 08.
                Case Session("Budget_CustomLabel").ToString.Trim 'Budget
                    ' The last caption ends with a space after "Control". Rows keep captions
                    ' exactly as split, so that space becomes part of the row text.
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Delete " & Session("Budget_CustomLabel") & ";04. Allow Add New;05. Delete " & Session("Budget_CustomLabel") & " Row;06. Allow Access to " & Session("gs_Employee_CusLabels_0").ToString.Trim & "s I manage;07. Allow Print;08. Allow Update Approved " & Session("Budget_CustomLabel") & ";09. Disable " & Session("gs_Employee_CusLabels_0") & " Control "
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|1|1|"
                    Else
                        ' 18 = nine entries. A saved "0|" becomes "0|" followed by eight "1|", so
                        ' only Allow Read is off.
                        If pSettingValue.Length < 18 Then
                            Do While pSettingValue.Length < 18
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Seventeen captions built from three labels: the Client label in captions 05 to
                ' 08, the ClientCon label in captions 09 to 12, and the employee label in caption
                ' 16.
                Case Session("Client_CustomLabel").ToString.Trim   'Client
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;05. Allow " & Session("Client_CustomLabel") & " Group Read;06. Allow " & Session("Client_CustomLabel") & " Group Update;07. Allow " & Session("Client_CustomLabel") & " Group Delete;08. Allow " & Session("Client_CustomLabel") & " Group New;09. Allow " & Session("ClientCon_CustomLabel") & " Read;10. Allow " & Session("ClientCon_CustomLabel") & " Update;11. Allow " & Session("ClientCon_CustomLabel") & " Delete;12. Allow " & Session("ClientCon_CustomLabel") & " New;13. Allow Access to Account Tab;14. Allow Auto Add Project;15. Allow Access to Transaction History;16. Disable " & Session("gs_Employee_CusLabels_0") & " Control;17. Show cost related information on the Account tab"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    Else
                        ' 34 = seventeen entries. The four ClientCon captions follow directly
                        ' after the group rights, so their flags sit at entries 8 to 11, or 9 to
                        ' 12 when pModID is 0.
                        If pSettingValue.Length < 34 Then
                            Do While pSettingValue.Length < 34
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If


                ' Two captions only. Any flags after the second are never read, and the padding
                ' target of 4 covers exactly the two that are.
                Case Session("CompanyCustomLabel").ToString.Trim   'Company
                    lCaption = "01. Allow Read;02. Allow Update"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Two entries, for Read and Update.
                        pSettingValue = "1|1|"
                    Else
                        If pSettingValue.Length < 4 Then
                            Do While pSettingValue.Length < 4
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Matched by the trimmed Time & Expense label. This branch, like the Expense Log
                ' and Reviewer branches, runs three scalar queries on every call before any
                ' caption is built, so a failed lookup skips the row loop entirely.
                Case Session("TECustomLabel").ToString.Trim  'Time&Expense
                    Dim lCustomTE1, lCustomTE2, lCustomTE3 As String
                    ' Captions 29 to 31 use the company's names for the three Other fields of Time
                    ' Entry.
                    lCustomTE1 = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName = 'Other1'", Session("cnGlobal"))
                    ' The three queries differ only in cFieldName, Other1 to Other3, and feed
                    ' captions 29, 30 and 31 in that order.
                    lCustomTE2 = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName = 'Other2'", Session("cnGlobal"))
                    lCustomTE3 = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName = 'Other3'", Session("cnGlobal"))

                    ' An empty caption falls back to "Custom 1", "Custom 2" or "Custom 3". The
                    ' variables are Strings, and VB's "=" treats Nothing as equal to "", so
                    ' Nothing falls back too. Thirty-eight captions, matching the 76-character
                    ' threshold below.
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New" & _
                                ";05. Allow Access to " & Session("TECustomLabel") & " of all " & Session("gs_Employee_CusLabels_0").ToString.Trim & "s" & _
                                ";06. Disable Sending Time Entries to Excel" & _
                                ";07. Allow to Approve " & Session("TECustomLabel") & _
                                ";08. Allow Change Billable/Non-Billable" & _
                                ";09. Allow Change Feature" & _
                                ";10. Show Amount Spent During Entry" & _
                                ";11. Allow Print" & _
                                ";12. Allow Copy & Paste" & _
                                ";13. Allow Adjust Date beyond Global Setting restriction" & _
                                ";14. Allow Edit Billed " & Session("TECustomLabel") & _
                                ";15. Allow Edit Memo" & _
                                ";16. Show Bill Rate and Cost Rates" & _
                                ";17. Allow Edit Approved " & Session("TECustomLabel") & _
                                ";18. Allow Edit " & Session("Activity_CustomLabel") & " Description" & _
                                ";19. Allow Access to " & Session("gs_Employee_CusLabels_0").ToString.Trim & "s I manage" & _
                                ";20. Allow Mark " & Session("TECustomLabel") & " as Over Time" & _
                                ";21. Show Submit options when submitting Time" & _
                                ";22. Allow Approve My time entries" & _
                                ";23. Disable " & Session("gs_Employee_CusLabels_0") & " Control;24. Show WUD;25. Show Amount;26. Allow Edit Amount;27. Hide Cost Rate;28. Show Classification;29. Allow Access to " & IIf(lCustomTE1 = "", "Custom 1", lCustomTE1) & ";30. Allow Access to " & IIf(lCustomTE2 = "", "Custom 2", lCustomTE2) & ";31. Allow Access to " & IIf(lCustomTE3 = "", "Custom 3", lCustomTE3) & ";32. Allow Access to Sheet View;33. Allow Access to Simple Time Card;34. Allow Access to Calendar View;35. Apply " & Session("gs_Project_CusLabels_0").ToString & " Control on top of " & Session("gs_Employee_CusLabels_0").ToString & " Control;36. Limit Editing to Self Only;37. Hide Income Account;38. Hide Expense Account"
                    ' A fixed thirty-eight entries, so the supervisor's row count matches the
                    ' captions whatever was saved.
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    Else
                        ' 76 = 38 entries, one per caption.
                        If pSettingValue.Length < 76 Then
                            ' From "1|0|" (4 characters) the loop adds thirty-six entries to reach
                            ' 76, so only Allow Update stays off.
                            Do While pSettingValue.Length < 76
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Matched by the employee label itself. That label also appears in captions 05 to
                ' 10 and 13, so renaming it changes both the row text and the module name that
                ' must be passed to reach this branch.
                Case Session("gs_Employee_CusLabels_0").ToString.Trim 'Salesperson
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;05. Allow Access to all " + Session("gs_Employee_CusLabels_0").ToString.Trim + "s data;06. Allow " & Session("gs_Employee_CusLabels_0") & " Group Read;07. Allow " & Session("gs_Employee_CusLabels_0") & " Group Update;08. Allow " & Session("gs_Employee_CusLabels_0") & " Group Delete;09. Allow " & Session("gs_Employee_CusLabels_0") & " Group New;10. Allow " & Session("gs_Employee_CusLabels_0") & " Group Print;11. Show Reminders;12. Allow Read Rate;13. Allow Access to " & Session("gs_Employee_CusLabels_0").ToString.Trim & "s I manage;14. Show cost related information on the Performance tab"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    Else
                        ' 28 = fourteen entries. A saved string of exactly 28 characters is used
                        ' unchanged.
                        If pSettingValue.Length < 28 Then
                            Do While pSettingValue.Length < 28
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Matched by the trimmed Expense Log label. It has thirty-eight captions, the same
                ' count as Time & Expense, with the label itself repeated in captions 05, 32 and
                ' 33.
                Case Session("ELCustomLabel").ToString.Trim  'E&L
                    Dim lCustomTE1, lCustomTE2, lCustomTE3 As String
                    ' Same lookup as the Time & Expense case but against the Expense Log table;
                    ' each Case block has its own lCustomTE variables.
                    lCustomTE1 = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName = 'Other1'", Session("cnGlobal"))
                    ' The results are used only in captions 29 to 31 of this branch; the Time
                    ' Entry captions fetched in the other branches are not reused here.
                    lCustomTE2 = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName = 'Other2'", Session("cnGlobal"))
                    lCustomTE3 = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName = 'Other3'", Session("cnGlobal"))

                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;05. Allow Access to " & Session("ELCustomLabel").ToString.Trim & " of all " & Session("gs_Employee_CusLabels_0").ToString.Trim & "s" & _
                     ";06. Approve When " & Session("gs_Employee_CusLabels_0") & " is Manager;07. Allow Approve Expense Entries;08. Allow Change Billable/Non-Billable;09. Allow Change;10. Allow Reimburse;11. Allow Mark Paid;12. Allow Copy & Paste;13. Show Amount Spent during Entry;14. Allow Adjust Date beyond Global Setting restriction;15. Allow Edit Billed Expense Entries;16. Allow Edit Approved Expense Entry;17. Allow Edit Memos;18. Allow Print;19. Allow Edit Expense Description;20. " & _
                             "Allow Access to " & Session("gs_Employee_CusLabels_0").ToString.Trim & "s I manage" & _
                             ";21. Show Submit options when submiting Expense;22. Allow Approve My expense entries" & _
                             ";23. Disable " & Session("gs_Employee_CusLabels_0") & " Control;24. Show Markup;25. Show Charge Amount;26. Show Cost Amount;27. Show Cost;28. Show Classification;29. Allow Access to " & IIf(lCustomTE1 = "", "Custom 1", lCustomTE1) & ";30. Allow Access to " & IIf(lCustomTE2 = "", "Custom 2", lCustomTE2) & ";31. Allow Access to " & IIf(lCustomTE3 = "", "Custom 3", lCustomTE3) & ";32. Allow Access to " & Session("ELCustomLabel").ToString & ";33. Allow Access to Simple " & Session("ELCustomLabel").ToString & ";34. Allow Edit Currency Multiplier;35. Apply " & Session("gs_Project_CusLabels_0").ToString & " Control on top of " & Session("gs_Employee_CusLabels_0").ToString & " Control;36. Limit Editing to Self Only;37. Hide Income Account;38. Hide Expense Account"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 76 Then
                            ' Padding only appends to the end, so the saved flags for captions 01
                            ' onward keep their positions while the missing tail defaults to on.
                            Do While pSettingValue.Length < 76
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' The Service and Expense Fee Schedule branches have the same seven-caption layout
                ' and the same 14-character target. They differ only in the SFS or EFS
                ' abbreviation in captions 03 and 05.
                Case "Service Fee Schedule"
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Delete SFS;04. Allow Add New;05. Allow Delete SFS Row;06. Allow Print" & _
               ";07. Disable " & Session("gs_Employee_CusLabels_0") & " Control"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|"
                    Else
                        ' 14 = seven entries. A saved "0|0|0|" becomes "0|0|0|1|1|1|1|", which
                        ' turns off Read, Update and Delete only.
                        If pSettingValue.Length < 14 Then
                            Do While pSettingValue.Length < 14
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Seven captions, one less than the full fee-schedule list. The employee-control
                ' caption sits last at 07, so its flag is the seventh entry.
                Case "Expense Fee Schedule"
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Delete EFS;04. Allow Add New;05. Allow Delete EFS Row;06. Allow Print" & _
               ";07. Disable " & Session("gs_Employee_CusLabels_0") & " Control"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 14 Then
                            Do While pSettingValue.Length < 14
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Twenty captions. Caption 06 embeds the trimmed employee label followed by "s",
                ' and caption 12 joins the raw label with &.
                Case "Invoice Review"
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow to Reverse Invoices;04. Allow Print & Preview Invoices;05. Allow Edit Memo;06. Allow Access to Data of all " + Session("gs_Employee_CusLabels_0").ToString.Trim + "s" + ";07. Allow Email Invoices;08. Allow Print Statements;09. Allow Change Invoice Number" + _
                                ";10. Allow Editing of Description and Memo fields for Billed Entries" + _
                                ";11. Allow Change Invoice Date" + _
                    ";12. Disable " & Session("gs_Employee_CusLabels_0") & " Control;13. Allow Editing of Posted Invoice;14. Allow to Post Invoices;15. Allow Approve;16. Allow Edit Approved Invoices;17. Allow to Create Late Fee Invoices;18. Allow Reverse Draft Invoices;19. Allow Reverse Posted Invoice;20. Allow edit Net Bill Amount on Late Fee Invoices"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    Else
                        ' 40 = twenty entries. A saved string of ten entries gains ten "1|", so
                        ' captions 11 to 20 default to on.
                        If pSettingValue.Length < 40 Then
                            Do While pSettingValue.Length < 40
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Eleven captions with a 22-character target. Caption 05 embeds the trimmed
                ' employee label followed by "s".
                Case "Payment"
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;05. Allow Access to Data of all " + Session("gs_Employee_CusLabels_0").ToString.Trim + "s" + ";06. Access to Prev Payment;07. Allow Print;08. Allow Download Credit Card Payments;09. Allow Apply Payments via Credit Card;10. Allow Credit Card Processing;11. Disable " & Session("gs_Employee_CusLabels_0") & " Control"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|"
                    Else
                        ' A saved string of five entries, for example, gains six "1|" entries, so
                        ' the credit card rights in captions 08 to 10 and the employee control in
                        ' 11 default to on.
                        If pSettingValue.Length < 22 Then
                            Do While pSettingValue.Length < 22
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' "Case Is =" is the same equality test as a plain Case value, so this branch
                ' matches the trimmed name "User Preferences" only.
                Case Is = "User Preferences"
                    '01. Allow Read; 02. Allow Update
                    lCaption = "01. Allow Read;02. Allow Update"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|"
                    Else
                        If pSettingValue.Length < 4 Then
                            Do While pSettingValue.Length < 4
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If


                ' Seventeen captions with the project label in captions 06 to 09. The 18-entry
                ' target is one more than the caption count, so when pModID is 0 a padded string
                ' still holds a real "1" for caption 17 instead of relying on the empty item after
                ' the final "|".
                Case Session("gs_Project_CusLabels_0").ToString.Trim  'Project
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;05. Allow Access to other Manager's data" + _
                             ";06. Allow " & Session("gs_Project_CusLabels_0").ToString & " Group Read;07. Allow " & Session("gs_Project_CusLabels_0").ToString & " Group Update" + _
                             ";08. Allow " & Session("gs_Project_CusLabels_0").ToString & " Group Delete;09. Allow " & Session("gs_Project_CusLabels_0").ToString & " Group Add New;10. Allow View Accounts;11. Allow set Billing Information" + _
                             ";12. Allow set Details Tab;13. Allow merge;14. Allow Access to Transaction History;15. Disable " & Session("gs_Employee_CusLabels_0") & " Control;16. Show Contract Amount;17. Show cost related information on the Account tab"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Eighteen entries for seventeen captions; the extra one is only read when
                        ' pModID is 0.
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 36 Then
                            Do While pSettingValue.Length < 36
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Fourteen captions, one per report group. The EC label in caption 04 is joined
                ' with & alone and its Case lies further down, so a missing EC entry gives "04.
                ' Report" here instead of an error.
                Case "Standard Reports"
                    lCaption = "01. Allow Read;02. Aging Report;03. " & Session("Activity_CustomLabel") & " Reports" & _
                                ";04. " & Session("EC_CustomLabel") & " Report" & _
                                ";05. Billing Reports;06. " & Session("Client_CustomLabel") & " Reports;07. " & Session("CompanyCustomLabel") & " Reports" & _
                                ";08. " & Session("gs_Employee_CusLabels_0") & " Reports;09. Project Reports;10. Payment Reports;11. Analysis Reports" & _
                                ";12. Recent Reports (Navigator);13. Disable " & Session("gs_Employee_CusLabels_0") & " Control;14. Accounts Payable"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    Else
                        ' 28 = fourteen entries. "1|" pads to fourteen "1" entries, leaving every
                        ' report group on.
                        If pSettingValue.Length < 28 Then
                            Do While pSettingValue.Length < 28
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Five captions with a 10-character target. A saved "0|0|" becomes "0|0|1|1|1|",
                ' which turns off Read and Update only.
                Case "Custom Reports"
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New" & _
                                ";05. Disable " & Session("gs_Employee_CusLabels_0") & " Control"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 10 Then
                            Do While pSettingValue.Length < 10
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Nine captions. Captions 07 to 09 call ToString on the Time & Expense, Expense
                ' Log, Budget and Estimate labels, and the Estimate Case lies further down, so a
                ' missing Estimate entry fails here even though this module is matched by a fixed
                ' name.
                Case "Report Center"
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;05. Disable " & Session("gs_Employee_CusLabels_0") & " Control" & _
                                ";06. Show Master Screen Cost Rates on Reports;07. Show " & Session("TECustomLabel").ToString & " Cost Rate on Reports" & _
                                ";08. Show " & Session("ELCustomLabel").ToString & " Cost Rate on Reports" & _
                                ";09. Show " & Session("Budget_CustomLabel").ToString & " / " & Session("Estimate_CustomLabel").ToString & " Cost Rate on Reports"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|1|1|"
                    Else
                        ' 18 = nine entries, one for each of the nine captions.
                        If pSettingValue.Length < 18 Then
                            Do While pSettingValue.Length < 18
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Four captions with an 8-character target. A saved "1|1|" keeps Read and Update
                ' as saved, and Restore and Change Database Password default to on.
                Case "Global Settings"
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Restore;04. Allow Change Database Password"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|"
                    Else
                        If pSettingValue.Length < 8 Then
                            Do While pSettingValue.Length < 8
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Unlike most label Cases, this one compares the trimmed module name with the raw
                ' Session value, without ToString or Trim. A label stored with spaces around it
                ' therefore cannot match the trimmed name.
                Case Session("EC_CustomLabel")   'EC
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;05. Allow Print;06. " & Session("EC_CustomLabel") & " Group Read;07. " & Session("EC_CustomLabel") & " Group Update" & _
                                    ";08. Allow Group Delete;09. " & Session("EC_CustomLabel") & " Group Add New;10. Allow Group Print;11. Access to Cost Rate and Markup;12. Disable " & Session("gs_Employee_CusLabels_0") & " Control"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|"
                    Else
                        ' 24 = twelve entries, matching the twelve captions and the twelve-entry
                        ' supervisor string.
                        If pSettingValue.Length < 24 Then
                            Do While pSettingValue.Length < 24
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Eight captions. Captions 02 and 03 name the Time & Expense and Expense Log
                ' tables through their labels.
                Case "Utilities Menu" 'did not include Import / Export
                    lCaption = "01. Allow Repair Compact;02. Allow to Repair " & Session("TECustomLabel") & " Table" & _
                                        ";03. Allow to Repair " & Session("ELCustomLabel") & " Table" & _
                                        ";04. Allow Recalc Acc Summ;05. Allow Change ID Codes;06. Allow Backup" & _
                                        ";07. Allow QuickUpdate;08. Allow Import Industry Codes"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Ten entries for eight captions; only eight are read, or entries two to
                        ' nine when pModID is 0.
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 20 Then
                            Do While pSettingValue.Length < 20
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If


                ' Eleven captions with a 22-character target. Caption 04 uses the employee label,
                ' while caption 09 uses the fixed word "Employee", so renaming the label leaves
                ' that caption unchanged.
                Case "Timer"
                    lCaption = "01. Allow to Run Timer;02. Allow to Log;03. Allow multiple timers;04. Allow access to all " & Session("gs_Employee_CusLabels_0").ToString.Trim & "s data;05. Allow to Change Billable/NonBillable;06. Allow adjust Time;07. Allow Adjust Date beyond Global Setting restriction;08. Hide B-Hours;09. Disable Employee Control;10. Apply " & Session("gs_Project_CusLabels_0").ToString & " Control on top of " & Session("gs_Employee_CusLabels_0").ToString & " Control;11. Limit editing to Self Only"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|"
                    Else
                        ' A saved "1|1|0|" becomes "1|1|0|" plus eight "1|", so only Allow
                        ' multiple timers is off.
                        If pSettingValue.Length < 22 Then
                            Do While pSettingValue.Length < 22
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Import and Export each have two captions and a 4-character target. Their second
                ' flag is the employee-control setting.
                Case "Import"
                    lCaption = "01. Allow Import;02. Disable " & Session("gs_Employee_CusLabels_0") & " Control"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|"
                    Else
                        If pSettingValue.Length < 4 Then
                            Do While pSettingValue.Length < 4
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Same two-caption shape as Import. Only the first caption's text differs.
                Case "Export"
                    lCaption = "01. Allow Export;02. Disable " & Session("gs_Employee_CusLabels_0") & " Control"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|"
                    Else
                        If pSettingValue.Length < 4 Then
                            Do While pSettingValue.Length < 4
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Two captions. An empty saved string pads to "1|1|", leaving both Read and Remove
                ' on.
                Case Is = "Reminder"
                    lCaption = "01. Allow Read;02. Allow Remove"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|"
                    Else
                        If pSettingValue.Length < 4 Then
                            Do While pSettingValue.Length < 4
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Twenty captions made mostly from labels joined with &. The vendor, estimate and
                ' purchase order labels have Cases further down, so a missing entry for any of
                ' them leaves an empty name here. Caption 01 has no space after "01." and caption
                ' 20 has two, and rows keep that spacing.
                Case "Find"
                    lCaption = "01.Allow Read;02. Allow " & Session("Activity_CustomLabel") & ";03. Allow " & Session("Budget_CustomLabel") & ";04. Allow " & Session("Client_CustomLabel") & ";" & _
                        "05. Allow " & Session("ClientCon_CustomLabel") & ";06. Allow " & Session("gs_Employee_CusLabels_0") & _
                        ";07. Allow " & Session("EC_CustomLabel") & ";08. Allow " & Session("ELCustomLabel") & ";09. Allow Fee Schedule;10. Allow Payment" & _
                        ";11. Allow Project;12. Allow " & Session("TECustomLabel") & ";13. Allow Transaction;14. Allow " & Session("Estimate_CustomLabel") & ";15. Allow " & Session("VNDRCustonLabel") & ";16. Allow " & Session("PurchaseOrder_CustomLabel") & _
                        ";17. Allow " & Session("VNDRCustonLabel") & " Bill;18. Allow Chart Of Accounts;19. Allow Personal TimeOff;20.  Allow " & Session("EC_CustomLabel") & " Fee Schedule"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Twenty-two entries for twenty captions; the threshold below pads to the
                        ' same count.
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    Else
                        ' 44 = twenty-two entries, two more than the twenty captions. Whichever
                        ' offset applies, at least one padded entry at the end is never read.
                        If pSettingValue.Length < 44 Then
                            Do While pSettingValue.Length < 44
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Six captions. The sixth is numbered "6." rather than "06.", which changes only
                ' its displayed text, not its flag position.
                Case Is = "Security"
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Change Password;04. Allow Turn Security on/off" + _
                        ";05. Allow Self Only;6. Allow Change Password [Password Tab]"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Every entry is 1, so the supervisor has every security right. The
                        ' string has seven entries for six captions.
                        pSettingValue = "1|1|1|1|1|1|1|"
                    Else
                        ' 14 = seven entries against six captions.
                        If pSettingValue.Length < 14 Then
                            Do While pSettingValue.Length < 14
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Fifteen captions. The vendor label appears in captions 06 to 10 through &, and
                ' the employee label appears in caption 05 through ToString.Trim.
                Case Session("VNDRCustonLabel").ToString.Trim 'Vendor
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;05. Allow access to all " + Session("gs_Employee_CusLabels_0").ToString.Trim + "s data;06. Allow " & Session("VNDRCustonLabel") & " Group Read;07. Allow " & Session("VNDRCustonLabel") & " Group Update;08.  Allow " & Session("VNDRCustonLabel") & " Group Delete;09. Allow " & Session("VNDRCustonLabel") & " Group New;10. Allow " & Session("VNDRCustonLabel") & " Group Print;11. Show Reminders;12. Allow Read Rate;13. Allow to Read History tab;14. Allow to Read Detail tab;15. Show cost related information on the Account tab"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    Else
                        ' 30 = fifteen entries. A saved string of exactly 30 characters is used
                        ' unchanged.
                        If pSettingValue.Length < 30 Then
                            Do While pSettingValue.Length < 30
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Two captions with a 4-character target, matching the two-entry supervisor
                ' string.
                Case "Custom Labels" 'Custom Labels
                    lCaption = "01. Allow Read;02. Allow Update"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|"
                    Else
                        If pSettingValue.Length < 4 Then
                            Do While pSettingValue.Length < 4
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' The name is assembled from two custom labels, so the module a caller must pass
                ' changes when either label is renamed.
                Case Session("gs_Project_CusLabels_0") & "/" & Session("gs_Employee_CusLabels_0") & " Control"
                    ' Five captions. A saved "1|" pads to "1|1|1|1|1|", so every right, including
                    ' viewing all projects, defaults to on.
                    lCaption = "01. Allow Read;02. Allow Update;03.  Allow Delete;04. Allow Add New;05. Allow to View All Projects"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 10 Then
                            Do While pSettingValue.Length < 10
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Six captions against a seven-entry supervisor string and a 14-character target.
                ' With either offset one entry is left over.
                Case "Integration"
                    lCaption = "01. Allow Sync Settings;02. Allow Send;03. Allow Get;04. Allow Sync;05. Allow Wizard;06. Allow Access to Sync Reports"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        ' Seven entries for six captions.
                        pSettingValue = "1|1|1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 14 Then
                            Do While pSettingValue.Length < 14
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Same nine-caption shape as the Budget branch, with the Estimate label in
                ' captions 03, 05 and 08. Budget is tested first, so a label shared by both
                ' modules resolves to Budget's captions.
                Case Session("Estimate_CustomLabel").ToString.Trim      'Estimate
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Delete " & Session("Estimate_CustomLabel") & _
                        ";04. Allow Add New;05. Allow Delete " & Session("Estimate_CustomLabel") & " Row;06. Allow Access to " & Session("gs_Employee_CusLabels_0").ToString.Trim & "s I manage;07. Allow Print;" & _
                        "08. Allow Update Approved " & Session("Estimate_CustomLabel") & ";09. Disable " & Session("gs_Employee_CusLabels_0") & " Control"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|1|1|"
                    Else
                        ' 18 = nine entries. A saved "0|1|" becomes "0|1|" plus seven "1|".
                        If pSettingValue.Length < 18 Then
                            Do While pSettingValue.Length < 18
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Five captions with a 10-character target. The employee-control flag sits last,
                ' at entry 4, or 5 when pModID is 0.
                Case "Document Management"
                    lCaption = "01. Allow Read;02. Allow Create Folder;03. Allow View Files;04. Allow View Email" & _
                                ";05. Disable " & Session("gs_Employee_CusLabels_0") & " Control"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 10 Then
                            Do While pSettingValue.Length < 10
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Three captions with a 6-character target, matching the three-entry supervisor
                ' string.
                Case "Log Viewer"  'Log Viewer
                    '01.Allow Read; 02. Allow Delete; 03. Print
                    lCaption = "01. Allow Read;02. Allow Delete;03. Allow Print"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|"
                    Else
                        If pSettingValue.Length < 6 Then
                            Do While pSettingValue.Length < 6
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If



                ' Five captions in Read, Update, Delete, Add New, Print order, with a 10-character
                ' target.
                Case "Currency Manager"
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;05. Allow Print"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 10 Then
                            Do While pSettingValue.Length < 10
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Three captions. Caption 03 has two spaces after "03.", and the row text keeps
                ' them.
                Case "Message"
                    lCaption = "01. Allow Read;02. Allow Send Messages;03.  Allow Delete"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|"
                    Else
                        If pSettingValue.Length < 6 Then
                            Do While pSettingValue.Length < 6
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Five captions with a 10-character target. An empty saved string becomes
                ' "1|1|1|1|1|".
                Case "Terms"  'Terms
                    '01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;05. Allow Print
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;05. Allow Print"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 10 Then
                            Do While pSettingValue.Length < 10
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Two captions, the first of which is a delete right. A saved "0|" becomes "0|1|",
                ' so that right is off while the employee control stays on.
                Case "Retainer History"
                    lCaption = "01. Allow Delete Retainer Invoice;02. Disable " & Session("gs_Employee_CusLabels_0") & " Control"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|"
                    Else
                        If pSettingValue.Length < 4 Then
                            Do While pSettingValue.Length < 4
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If


                ' Six captions with a 12-character target. Captions 05 and 06 cover shared entries
                ' separately from the personal rights in 02 and 03.
                Case "Auto Complete"
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Add New;05. Allow Update Shared;06. Allow Delete Shared"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 12 Then
                            Do While pSettingValue.Length < 12
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Six captions. Print comes fourth and Create New fifth, an order that differs
                ' from modules listing Add New fourth, so flag positions cannot be copied between
                ' modules.
                Case "Credit Memo"
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Print;05. Allow Create New Credit Memo;06. Disable " & Session("gs_Employee_CusLabels_0") & " Control"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 12 Then
                            Do While pSettingValue.Length < 12
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Select Case compares whole strings, so this does not catch the "... Journal
                ' Category" module further down.
                Case Session("gs_Project_CusLabels_0").ToString.Trim & " Journal"
                    ' Five captions with a 10-character target, in Read, Update, Delete, Print,
                    ' Add New order.
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Print;05. Allow Add New"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 10 Then
                            Do While pSettingValue.Length < 10
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Ten captions in two groups. Captions 01 to 04 and 09 grant access to a
                ' navigator, and captions 05 to 08 and 10 show its charts, so the access and chart
                ' flags for one navigator are not adjacent.
                Case "Navigators" 'Right Access for Navigators
                    lCaption = "01. Allow Access to " & Session("CompanyCustomLabel") & " Navigator;02. Allow Access to Billing Navigator" & _
                        ";03. Allow Access to Time and Expense Navigator;04. Allow Access to Management Navigator" & _
                        ";05. Show Charts on " & Session("CompanyCustomLabel") & " Navigator;06. Show Charts on Billing Navigator" & _
                        ";07. Show Charts on Time and Expense Navigator;08. Show Charts on Management Navigator;09. Allow Access to accounting Navigator;10. Show charts on Accounting Navigator"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|"
                    Else
                        ' 20 = ten entries. A saved "1|1|1|1|" keeps the four access flags as
                        ' saved, and every chart flag after them defaults to on.
                        If pSettingValue.Length < 20 Then
                            Do While pSettingValue.Length < 20
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Thirteen captions with a 26-character target. Caption 07 uses the fixed word
                ' "Employee", and caption 13 ends with a space that stays in the row text.
                Case Session("PurchaseOrder_CustomLabel").ToString.Trim   'PO
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Add New;04. Allow Delete;05. Allow Print;06. Allow Recieve Items;07. Disable Employee Control;08. Allow Approve;09. Allow Edit Approve;10. Allow Change;11. Allow Import Feature;12. Allow Submit;13. Allow View Transaction History "

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 26 Then
                            Do While pSettingValue.Length < 26
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Five captions in Read, Update, Add New, Delete, Print order. Several other
                ' modules put Delete before Add New, so a flag string from one module cannot be
                ' reused for another.
                Case "Chart of Accounts"
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Add New;04. Allow Delete;05. Allow Print"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 10 Then
                            Do While pSettingValue.Length < 10
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Matched by the trimmed vendor label plus " Bill". It has twelve captions and a
                ' 24-character target, and caption 12 joins the raw project and employee labels
                ' with &.
                Case Session("VNDRCustonLabel").ToString.Trim & " Bill"
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Add New;04. Allow Delete;05. Allow Print;06. Disable " & Session("gs_Employee_CusLabels_0") & " Control;07. Allow Change Feature;08. Allow Import Feature;09. Allow Submit;10. Allow Approve" & _
                    ";11. Allow Edit Approved;12. Apply " & Session("gs_Project_CusLabels_0") & " Control on top of " & Session("gs_Employee_CusLabels_0") & " Control"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 24 Then
                            Do While pSettingValue.Length < 24
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Labels for the employee, Activity, EC, Client and project modules are all joined
                ' with & alone. A missing EC entry, whose Case does not call ToString, leaves an
                ' empty word in captions 09 and 12 rather than an error.
                Case "Dashboard"
                    lCaption = "01. Monthly Cash Flow;02. Monthly Billing;03. Monthly Aging;04. Billable Hours" & _
                    ";05. Non-Billable Hours;06. UnBilled Time;07. Top Ten " & Session("gs_Employee_CusLabels_0") & _
                    ";08. Top Ten " & Session("Activity_CustomLabel") & ";09. Top Ten " & Session("EC_CustomLabel") & _
                    ";10. Top Ten " & Session("Client_CustomLabel") & "s" & _
                    ";11. Top Ten " & Session("gs_Project_CusLabels_0") & "s" & _
                    ";12. Money Owed by " & Session("Client_CustomLabel") & "s" & _
                    ";13. " & Session("gs_Project_CusLabels_0") & " Account Balance" & _
                    ";14. Aged Receivables;15. Gross Margins by " & Session("gs_Project_CusLabels_0") & ";16. Gross Margins by " & Session("Client_CustomLabel")


                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|"
                    Else
                        ' 32 = 16 entries, one per caption.
                        If pSettingValue.Length < 32 Then
                            Do While pSettingValue.Length < 32
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Five captions in Read, Add New, Update, Delete, Print order, which differs from
                ' the Journal branch above even though both names start with the project label.
                Case Session("gs_Project_CusLabels_0").ToString.Trim & " Journal Category"
                    lCaption = "01. Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete;05. Allow Print"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 10 Then
                            Do While pSettingValue.Length < 10
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Six captions with a 12-character target. Captions 01 to 03 have two spaces after
                ' the number and 05 has none, and rows keep that spacing.
                Case "Personal Time Off"
                    lCaption = "01.  Allow Read;02.  Allow Update/Delete;03.  Allow Print;04. Allow Approve/unapproved/Reject;05.Allow access to data of all " & Session("gs_Employee_CusLabels_0").ToString.Trim & "s;06. Allow access to " & Session("gs_Employee_CusLabels_0").ToString.Trim & "s I manage"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 12 Then
                            Do While pSettingValue.Length < 12
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' A fixed module name. Like Time & Expense, this branch runs three queries on
                ' every call.
                Case "Reviewer"
                    Dim lCustomTE1, lCustomTE2, lCustomTE3 As String
                    ' The Reviewer captions 05 to 07 use the Time Entry custom field names, not
                    ' the Expense Log ones.
                    lCustomTE1 = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName = 'Other1'", Session("cnGlobal"))
                    lCustomTE2 = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName = 'Other2'", Session("cnGlobal"))
                    lCustomTE3 = gf_ExecuteQueryScalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName = 'Other3'", Session("cnGlobal"))

                    ' Seven captions. The text after the fifth ";" is " 06. ...", so caption 06
                    ' starts with a space that stays in the row.
                    lCaption = "01.  Restrict " & Session("gs_Employee_CusLabels_0") & _
                        " and " & Session("VNDRCustonLabel") & " List to the ones I Manage;02. Allow Read" & _
                        ";03.Allow view time and expense only of " & Session("gs_Project_CusLabels_0") & _
                        "s I manage;04.  Allow Update Rates;05. Allow Access to " & IIf(lCustomTE1 = "", "Custom 1", lCustomTE1) & _
                        "; 06. Allow Access to " & IIf(lCustomTE2 = "", "Custom 2", lCustomTE2) & _
                        ";07. Allow Access to " & IIf(lCustomTE3 = "", "Custom 3", lCustomTE3)
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|"
                    Else
                        ' 14 = seven entries. A saved "1|" becomes "1|" plus six "1|", so all
                        ' seven captions are on.
                        If pSettingValue.Length < 14 Then
                            Do While pSettingValue.Length < 14
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Four captions with an 8-character target. Caption 04 names the employee label
                ' joined with &.
                Case "Attachments"
                    '01. Allow Read;02. Allow Update Description;03. Allow Delete;04. Allow Access to other Employee Files
                    lCaption = "01. Allow Read;02. Allow Update Description;03. Allow Delete;04. Allow Access to other " & Session("gs_Employee_CusLabels_0") & " Files"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|"
                    Else
                        If pSettingValue.Length < 8 Then
                            Do While pSettingValue.Length < 8
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Seven captions. The last one ends with the Estimate label followed by a space,
                ' which stays in the row text.
                Case "Assign"
                    '01. Allow Read;02. Allow Assign;03. Allow Unassign ;04. Allow Assign Service Fee Schedule; 05. Allow Assign Expense Fee Schedule; 06. Allow Assign Budget; 07. Allow Assign Estimate
                    lCaption = "01. Allow Read;02. Allow Assign;03. Allow Unassign" + _
                            ";04. Allow Assign Service Fee Schedule;05. Allow Assign Expense Fee Schedule" + _
                            ";06. Allow Assign " & Session("Budget_CustomLabel") & _
                            ";07. Allow Assign " & Session("Estimate_CustomLabel") & " "
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 14 Then
                            Do While pSettingValue.Length < 14
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Four captions in Read, New, Update, Delete order, with an 8-character target.
                Case "Memorized Invoices"
                    lCaption = "01. Allow Read;02. Allow New;03. Allow Update;04. Allow Delete"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|"
                    Else
                        If pSettingValue.Length < 8 Then
                            Do While pSettingValue.Length < 8
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Seven captions with a 14-character target. The employee-control flag comes last,
                ' at entry 6, or 7 when pModID is 0.
                Case "Allocate Hours and Units"
                    lCaption = "01. Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete;05. Allow Print" & _
                                ";06. Allow to view all projects;07. Disable " & Session("gs_Employee_CusLabels_0") & " Control"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 14 Then
                            Do While pSettingValue.Length < 14
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Five captions with a 10-character target. Caption 05 embeds the trimmed employee
                ' label followed by "s".
                Case "To-Do-List"
                    lCaption = "01.  Allow Read;02.  Allow Add New;03.  Allow Update;04.  Allow Delete;05. Allow access to data of all " & Session("gs_Employee_CusLabels_0").ToString.Trim & "s"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 10 Then
                            Do While pSettingValue.Length < 10
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Three captions. Caption 03 widens the delete right of caption 02 to everyone's
                ' entries, and its flag is read separately.
                Case "Workflow"
                    lCaption = "01.  Allow Read;02.  Allow Delete;03.  Allow Delete for All"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|"
                    Else
                        If pSettingValue.Length < 6 Then
                            Do While pSettingValue.Length < 6
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Four captions in Read, Add New, Update, Delete order, with an 8-character
                ' target.
                Case "Deposits"
                    '01.  Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete
                    lCaption = "01.  Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|"
                    Else
                        If pSettingValue.Length < 8 Then
                            Do While pSettingValue.Length < 8
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' The vendor label is joined without trimming, so the passed name must equal "Pay
                ' " + label + " Bills" with the label's own spacing, and the module name then
                ' trimmed.
                Case "Pay " & Session("VNDRCustonLabel") & " Bills"
                    lCaption = "01.  Allow Read;02. Allow Pay Bills;03. Allow Discount / Credits"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|"
                    Else
                        If pSettingValue.Length < 6 Then
                            Do While pSettingValue.Length < 6
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Five captions. Discount is the fifth flag, so a saved "1|1|1|1|" gains one "1|"
                ' and leaves Discount on.
                Case "Write Checks"
                    lCaption = "01. Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete;05. Allow Discount"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 10 Then
                            Do While pSettingValue.Length < 10
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Four captions with an 8-character target, matched by the literal name "Transfer
                ' Funds".
                Case Is = "Transfer Funds"
                    lCaption = "01. Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|"
                    Else
                        If pSettingValue.Length < 8 Then
                            Do While pSettingValue.Length < 8
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Six captions with a 12-character target. Clone and Reverse are the fifth and
                ' sixth flags.
                Case Is = "General Journal"
                    '01. Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete;05. Allow Clone;06. Allow Reverse
                    lCaption = "01. Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete;05. Allow Clone;06. Allow Reverse"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 12 Then
                            Do While pSettingValue.Length < 12
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Five captions with a 10-character target. View Details is the fifth flag.
                Case "Accounts Payable"
                    lCaption = "01. Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete;05. Allow View Details"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 10 Then
                            Do While pSettingValue.Length < 10
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Four captions with an 8-character target. It has the same shape as Transfer
                ' Funds, Credit Card and Enter Credit, but each is matched only by its own name.
                Case "Accounts Receivable"
                    lCaption = "01. Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete"
                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|"
                    Else
                        If pSettingValue.Length < 8 Then
                            Do While pSettingValue.Length < 8
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Same five-caption shape and 10-character target as Accounts Payable and Bank
                ' Account Journal.
                Case "Account Journal"
                    lCaption = "01. Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete;05. Allow View Details"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 10 Then
                            Do While pSettingValue.Length < 10
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If


                ' Five captions. Whole-string comparison keeps this name apart from "Account
                ' Journal" above.
                Case "Bank Account Journal"
                    lCaption = "01. Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete;05. Allow View Details"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|1|"
                    Else
                        If pSettingValue.Length < 10 Then
                            Do While pSettingValue.Length < 10
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Four captions with an 8-character target. "Credit Card Payment" below is a
                ' separate name, kept apart by whole-string comparison.
                Case "Credit Card"
                    lCaption = "01. Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|"
                    Else
                        If pSettingValue.Length < 8 Then
                            Do While pSettingValue.Length < 8
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Four captions in Read, Update, Delete, Discount order. It has no Add New right,
                ' so the fourth flag means Discount here.
                Case "Credit Card Payment"
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow Delete;04. Allow Discount"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|"
                    Else
                        If pSettingValue.Length < 8 Then
                            Do While pSettingValue.Length < 8
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Four captions in Read, Add New, Update, Delete order, with an 8-character
                ' target.
                Case "Enter Credit"
                    lCaption = "01. Allow Read;02. Allow Add New;03. Allow Update;04. Allow Delete"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|1|"
                    Else
                        If pSettingValue.Length < 8 Then
                            Do While pSettingValue.Length < 8
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Three captions. Alignment is the third flag.
                Case "Print Checks"
                    lCaption = "01. Allow Read;02. Allow Print;03. Allow Alignment"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|"
                    Else
                        If pSettingValue.Length < 6 Then
                            Do While pSettingValue.Length < 6
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Three captions in Read, New, Print order, with a 6-character target.
                Case "Reconcile"

                    lCaption = "01. Allow Read;02. Allow New;03. Allow Print"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|"
                    Else
                        If pSettingValue.Length < 6 Then
                            Do While pSettingValue.Length < 6
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If


                ' Built from the project label, so the name to pass changes when that label is
                ' renamed.
                Case Session("gs_Project_CusLabels_0").ToString.Trim & " " & "Center"
                    ' Three captions. Caption 03 joins the raw project label with & and has two
                    ' spaces before "other", which the row text keeps.
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow access to  other " & Session("gs_Project_CusLabels_0") & " Manager's data"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|"
                    Else
                        If pSettingValue.Length < 6 Then
                            Do While pSettingValue.Length < 6
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Three captions. Captions 02 and 03 read the Client label through ToString.
                Case Is = "Collections"
                    lCaption = "01. Allow Read;02. Allow Access to " + Session("Client_CustomLabel").ToString + " Stats;03. Allow Access to " + Session("Client_CustomLabel").ToString + " Details"

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|"
                    Else
                        If pSettingValue.Length < 6 Then
                            Do While pSettingValue.Length < 6
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

                ' Three captions. Caption 03 joins the employee and Time & Expense labels with a
                ' space between them.
                Case Is = "Overtime Calculator"
                    lCaption = "01. Allow Read;02. Allow Update;03. Allow update other " + Session("gs_Employee_CusLabels_0").ToString + " " + Session("TECustomLabel").ToString

                    If txtEmployee.Text.Trim.ToUpper = "SUPERVISOR" Then
                        pSettingValue = "1|1|1|"
                    Else
                        If pSettingValue.Length < 6 Then
                            Do While pSettingValue.Length < 6
                                pSettingValue += "1|"
                            Loop
                        End If
                    End If

            End Select

            ' pModID is a String compared with the number 0, so VB converts it to a number: "0"
            ' and "00" both give the one-position shift. A non-numeric ID raises a cast error
            ' here, which ends the call before any row is added. With lLocate = 1 the flags are
            ' read from the second entry, so the string needs one entry more than there are
            ' captions. A string padded to exactly the caption count ends in "|", which leaves an
            ' empty last item where the final caption looks for its flag; it reads as on.
            If pModID = 0 Then
                ' Flags start at the second entry: caption 01 reads entry index 1, so entry 0 is
                ' never shown for these rows.
                lLocate = 1
            Else
                ' Captions read from entry index 0 upward, one flag per caption in the same order.
                lLocate = 0
            End If
            ' Captions are split on ";". A custom label containing ";" adds a caption and moves
            ' every later caption onto the next flag, possibly past the end of the list.
            For lCount = 0 To lCaption.Split(";").Length - 1
                ' NewRow only creates a detached row with the table's schema. The row joins the
                ' table at Rows.Add below, so a failure between the two leaves no half-filled row
                ' in the table.
                lRowN = f_DtAccessName.NewRow
                ' Column order is fixed: 0 module ID, 1 module name, 2 caption text, 3 on/off
                ' state.
                lRowN(0) = pModID
                ' Every row from one call carries the same ID and name. That is what ties each
                ' caption back to its module once several modules share the table.
                lRowN(1) = pModName
                ' The caption list is split again on every pass, and the item is stored untrimmed,
                ' so spaces around an item stay in the row text.
                lRowN(2) = lCaption.Split(";")(lCount)
                ' "0" gives False and any other flag True, so an empty item (a module saved as
                ' "|" holds one) is on, as a missing one is. An index past the end raises
                ' IndexOutOfRangeException, which stops the loop, keeps the rows already added
                ' and skips the rebind.
                lRowN(3) = pSettingValue.Split("|")(lCount + lLocate).Trim <> "0"
                ' The row is added only after all four columns are set, so rows appear in caption
                ' order within the module.
                f_DtAccessName.Rows.Add(lRowN)
            Next

            ' Binds the whole table, including rows added by earlier calls for other modules.
            BindGrid(f_DtAccessName)

        Catch ex As Exception
            ' RegisterStartupScript ignores a second registration with the same type and key in
            ' one request. Several failing calls in one request therefore still raise a single
            ' alert, and it carries no detail of the exception.
            Page.ClientScript.RegisterStartupScript(Page.GetType(), "Alert1Message", "<script language=Javascript>alert('ERROR.'); </script>")
        End Try

    End Sub

End Class
