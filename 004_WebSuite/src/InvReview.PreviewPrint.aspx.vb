' Collects the invoices ticked in the review grid and groups them by contract type into Crystal
' Reports record-selection formulas. When printing, it also stamps each selected invoice's
' LastPrintedOn and passes each non-empty group built against TransactionTable to
' fp_PrintBillsActual along with a report template. fp_PreviewPrint reads each selected row's
' details from the DataTable held in Session("dtIR"), matched through the row number in grid cell
' 27. Custom invoices are grouped by their own report file instead of a fixed template.
' fp_PrintBillsActual resolves the template path under Session("InvoicesPath"), sets the draft
' parameter from chkDraftInv and appends the formula to the ViewState entry
' IR_SelectionFormulaMultipeInv, so that entry must already hold a value before the first call.
#Region "Imports"
Imports System
Imports System.Collections
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Net.Mail
Imports System.Web.UI.DataVisualization.Charting
Imports System.Drawing.Color
Imports CrystalDecisions
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine

Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Enterprise
Imports System.Web.Hosting


Imports System.math

Imports System.Web.Security.AntiXss
Imports Microsoft.VisualBasic
Imports System.Web.HttpUtility
Imports GleamTech.DocumentUltimate


#End Region

Partial Public Class InvReview
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Only the value "PRINT" causes database updates and the calls to fp_PrintBillsActual. Any
    ''' other value only builds the formula strings, which are locals and are dropped when the
    ''' method returns.
    ''' </summary>
    Private Sub fp_PreviewPrint(ByVal PreviewOrPrint As String)

        ' li_Max indexes the parallel arrays ls_ReportType and ls_SelArr. It starts at 0, meaning
        ' no custom report file has been seen yet, and keeps its value across grid rows so later
        ' custom rows know the lists are already started.
        Dim li_row, li_Max As Integer
        Dim lb_ManualVoid As String
        Dim ls_ReportType() As String
        Dim ls_M_Id As String

        Dim li_cnt As Integer
        Dim ls_SelArr() As String
        Dim ls_CText As String = ""
        Dim ls_InvFilterj As String = ""
        Dim ls_Fixed As String = ""
        Dim ls_Hourly As String = ""
        Dim ls_CostPlus As String = ""
        Dim ls_HNTE As String = ""
        Dim ls_Percentage As String = ""
        Dim ls_Recurring As String = ""
        Dim ls_RNTE As String = ""
        Dim ls_Obsolete As String = ""
        Dim ls_Marketing As String = ""
        Dim ls_Overhead As String = ""

        ' ls_voidinv, ls_fixedar, ls_hourlyar, ls_costplusinv, ls_JointInv and ls_archiveinv
        ' collect voided invoices. Their clauses test TransactionArchive, while the live groups
        ' test TransactionTable.
        Dim ls_ReportFileTmp, ls_ConType, ls_InvType, ls_JointInv, _
            ls_fixedar, ls_hourlyar, ls_voidinv, ls_costplusinv, ls_archiveinv As String
        Dim ls_TmpField, ls_LateFee As String
        Dim ls_Multiple As String = ""


        Dim ls_EmailFlag As String = ""
        Dim ls_InvPrinted As String = ""
        Dim lb_EmailInvoice As Boolean = False
        Dim ls_InvFile As String
        Dim ls_Joint As String
        Dim ls_SendBill As String
        Dim ln_SendBill As Integer

        ls_InvPrinted = ""
        ls_ReportFileTmp = ""
        ls_ConType = ""


        ls_voidinv = ""
        ls_archiveinv = ""
        lb_ManualVoid = ""
        ls_LateFee = ""
        ' Both arrays span indexes 0 to 200, but only slots 1 upward are used. Slots are filled
        ' one after another, so the first empty slot marks the end of the list, which the print
        ' loop at the end relies on.
        ReDim ls_SelArr(200)
        ReDim ls_ReportType(200)


        ls_CostPlus = ""
        ls_JointInv = ""
        ls_fixedar = ""
        ls_hourlyar = ""
        ls_costplusinv = ""
        ls_InvType = ""
        ls_EmailFlag = ""
        ls_InvPrinted = ""
        ls_Fixed = ""
        ls_Hourly = ""
        ls_CostPlus = ""
        ls_HNTE = ""
        ls_Percentage = ""
        ls_Recurring = ""
        ls_RNTE = ""
        ls_Marketing = ""
        ls_Overhead = ""

        Dim lc As Integer = 0

        ' Walks every grid row. Only rows whose chkSelected box is ticked take part.
        For li_cnt = lc To gridIR.Items.Count - 1

            Dim cb As CheckBox = CType(gridIR.Items(li_cnt).FindControl("chkSelected"), CheckBox)


            If cb.Checked = True Then


                li_row = gridIR.Items(li_cnt).ItemIndex
                ' Cell 27 holds the row number that links the grid row to its DataTable row. dr(0)
                ' assumes the Select finds at least one match, and only the first match is used.
                Dim dr() As DataRow = CType(Session("dtIR"), DataTable).Select("Row=" & gridIR.Items(li_cnt).Cells(27).Text)


                'Need to update the email flag for Email optional billing
                ls_M_Id = dr(0).Item("TransactionID")
                ' These fields are assigned straight to String variables, so a DBNull value in any
                ' of them makes the implicit conversion throw.
                ls_Joint = dr(0).Item("TransactionJointInv")
                ls_ConType = dr(0).Item("ProjectConType")
                ls_InvType = dr(0).Item("InvType")
                ls_EmailFlag = dr(0).Item("EmailFlag")

                ls_InvPrinted = dr(0).Item("Inv#")
                lb_ManualVoid = dr(0).Item("IsManualInv")
                ls_LateFee = dr(0).Item("IsLateFeeInvoice")
                ls_InvFile = dr(0).Item("InvFile")

                ls_EmailFlag = dr(0).Item("EmailFlag")
                ls_SendBill = dr(0).Item("TransactionInvSendBill")


                ' ln_SendBill is never reset inside the loop, so once any row sets it to -1 it
                ' stays -1 for the rows after it. ls_LateFee is compared numerically with -1, so
                ' it must hold a numeric string.
                If ls_SendBill = "Y" Then ln_SendBill = -1
                If ls_SendBill <> "B" And ls_LateFee = -1 Then ln_SendBill = -1


                ' ls_EmailFlag is also compared as a number here. A row counts for email when
                ' send-bill is on and the flag is non-zero.
                If ln_SendBill = -1 And ls_EmailFlag <> 0 Then
                    lb_EmailInvoice = True
                End If

                ' A joint invoice flag overrides ProjectConType, so joint invoices always use the
                ' "JOINT" group or, when voided, the joint archive group.
                If ls_Joint = "-1" Then
                    ls_ConType = "JOINT"
                End If

                ' A blank contract type forces the standard path. There an empty ls_ConType
                ' matches no named case and falls through to Case Else, so it lands in the fixed
                ' group unless the void box is ticked.
                If Trim(UCase(ls_ConType)) = "" Then ls_InvType = "STANDARD"
                Dim ls_VoidType As String = ""
                ' The invoice type is upper-cased, but the inner Select Case on ls_ConType is
                ' case-sensitive. For example, "hourly" in lower case falls to Case Else and joins
                ' the fixed group. Rows whose type is neither STANDARD nor CUSTOM are not added to
                ' any group, although they are still stamped when printing.
                Select Case UCase(ls_InvType)
                    Case "STANDARD"
                        ' Voiding replaces ls_ConType with "Void" so the Void case is chosen,
                        ' while ls_VoidType keeps the real contract type for choosing which
                        ' archive group to use.
                        If (CType(gridIR.Items(li_cnt).FindControl("ChkIsVoid"), CheckBox)).Checked = True Then
                            ls_VoidType = ls_ConType
                            ls_ConType = "Void"
                        End If
                        Select Case ls_ConType
                            Case "JOINT"
                                ' Each group's formula grows by OR-ing one clause per invoice. For
                                ' invoices 1001 and 1002 it becomes
                                ' "{TransactionTable.TransactionInvNum} = '1001' AND
                                ' IsNull({TransactionTable.PayID}) or
                                ' ({TransactionTable.TransactionInvNum} = '1002' AND
                                ' IsNull({TransactionTable.PayID}))". Only the first clause is
                                ' unbracketed, which reads the same because AND binds tighter than
                                ' OR.
                                If ls_InvFilterj = "" Then
                                    ls_InvFilterj = "{TransactionTable.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionTable.PayID})"
                                Else
                                    ls_InvFilterj = ls_InvFilterj & " or ({TransactionTable.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionTable.PayID}))"
                                End If

                                ' ls_Multiple builds a plain filter with no Crystal braces and no
                                ' PayID test. Every branch that groups a row appends that row's
                                ' invoice number to it.
                                If ls_Multiple = "" Then
                                    ls_Multiple = "TransactionInvNum = '" & ls_InvPrinted & "'"
                                Else
                                    ls_Multiple = ls_Multiple & " or TransactionInvNum = '" & ls_InvPrinted & "'"
                                End If
                            Case "Hourly"
                                If ls_Hourly = "" Then
                                    ls_Hourly = "{TransactionTable.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionTable.PayID})"
                                Else
                                    ls_Hourly = ls_Hourly & " or ({TransactionTable.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionTable.PayID}))"
                                End If

                                If ls_Multiple = "" Then
                                    ls_Multiple = "TransactionInvNum = '" & ls_InvPrinted & "'"
                                Else
                                    ls_Multiple = ls_Multiple & " or TransactionInvNum = '" & ls_InvPrinted & "'"
                                End If
                            ' Both cost-plus contract types share one group and therefore one
                            ' template.
                            Case "Cost + Percentage", "Cost + Fixed Fee"
                                If ls_CostPlus = "" Then
                                    ls_CostPlus = "{TransactionTable.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionTable.PayID})"
                                Else
                                    ls_CostPlus = ls_CostPlus & " or ({TransactionTable.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionTable.PayID}))"
                                End If

                                If ls_Multiple = "" Then
                                    ls_Multiple = "TransactionInvNum = '" & ls_InvPrinted & "'"
                                Else
                                    ls_Multiple = ls_Multiple & " or TransactionInvNum = '" & ls_InvPrinted & "'"
                                End If

                            Case "Hourly Not to Exceed"
                                If ls_HNTE = "" Then
                                    ls_HNTE = "{TransactionTable.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionTable.PayID})"
                                Else
                                    ls_HNTE = ls_HNTE & " or ({TransactionTable.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionTable.PayID}))"
                                End If

                                If ls_Multiple = "" Then
                                    ls_Multiple = "TransactionInvNum = '" & ls_InvPrinted & "'"
                                Else
                                    ls_Multiple = ls_Multiple & " or TransactionInvNum = '" & ls_InvPrinted & "'"
                                End If
                            Case "Marketing"
                                If ls_Marketing = "" Then
                                    ls_Marketing = "{TransactionTable.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionTable.PayID})"
                                Else
                                    ls_Marketing = ls_Marketing & " or ({TransactionTable.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionTable.PayID}))"
                                End If
                                If ls_Multiple = "" Then
                                    ls_Multiple = "TransactionInvNum = '" & ls_InvPrinted & "'"
                                Else
                                    ls_Multiple = ls_Multiple & " or TransactionInvNum = '" & ls_InvPrinted & "'"
                                End If
                            Case "Overhead"
                                If ls_Overhead = "" Then
                                    ls_Overhead = "{TransactionTable.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionTable.PayID})"
                                Else
                                    ls_Overhead = ls_Overhead & " or ({TransactionTable.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionTable.PayID}))"
                                End If
                                If ls_Multiple = "" Then
                                    ls_Multiple = "TransactionInvNum = '" & ls_InvPrinted & "'"
                                Else
                                    ls_Multiple = ls_Multiple & " or TransactionInvNum = '" & ls_InvPrinted & "'"
                                End If
                            Case "Percentage"
                                If ls_Percentage = "" Then
                                    ls_Percentage = "{TransactionTable.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionTable.PayID})"
                                Else
                                    ls_Percentage = ls_Percentage & " or ({TransactionTable.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionTable.PayID}))"
                                End If
                                If ls_Multiple = "" Then
                                    ls_Multiple = "TransactionInvNum = '" & ls_InvPrinted & "'"
                                Else
                                    ls_Multiple = ls_Multiple & " or TransactionInvNum = '" & ls_InvPrinted & "'"
                                End If
                            Case "Recurring"
                                If ls_Recurring = "" Then
                                    ls_Recurring = "{TransactionTable.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionTable.PayID})"
                                Else
                                    ls_Recurring = ls_Recurring & " or ({TransactionTable.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionTable.PayID}))"
                                End If
                                If ls_Multiple = "" Then
                                    ls_Multiple = "TransactionInvNum = '" & ls_InvPrinted & "'"
                                Else
                                    ls_Multiple = ls_Multiple & " or TransactionInvNum = '" & ls_InvPrinted & "'"
                                End If
                            Case "Recurring With Cap"
                                If ls_RNTE = "" Then
                                    ls_RNTE = "{TransactionTable.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionTable.PayID})"
                                Else
                                    ls_RNTE = ls_RNTE & " or ({TransactionTable.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionTable.PayID}))"
                                End If
                                If ls_Multiple = "" Then
                                    ls_Multiple = "TransactionInvNum = '" & ls_InvPrinted & "'"
                                Else
                                    ls_Multiple = ls_Multiple & " or TransactionInvNum = '" & ls_InvPrinted & "'"
                                End If
                            Case "Void"
                                ' IsManualInv is held as the string "-1" for true. Manual voids
                                ' all go to one archive group whatever their contract type.
                                If lb_ManualVoid = "-1" Then
                                    If ls_voidinv = "" Then
                                        ls_voidinv = "{TransactionArchive.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionArchive.PayID})"
                                    Else
                                        ls_voidinv = ls_voidinv & " or ({TransactionArchive.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionArchive.PayID}))"
                                    End If
                                Else
                                    ' Non-manual voids are split by their original contract type.
                                    ' Types not named here, such as Percentage or Recurring, share
                                    ' the general archive group ls_archiveinv.
                                    Select Case ls_VoidType
                                        Case "Fixed"
                                            If ls_fixedar = "" Then
                                                ls_fixedar = "{TransactionArchive.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionArchive.PayID})"
                                            Else
                                                ls_fixedar = ls_fixedar & " or ({TransactionArchive.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionArchive.PayID}))"
                                            End If
                                        Case "JOINT"
                                            If ls_JointInv = "" Then
                                                ls_JointInv = "{TransactionArchive.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionArchive.PayID})"
                                            Else
                                                ls_JointInv = ls_JointInv & " or ({TransactionArchive.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionArchive.PayID}))"
                                            End If
                                        Case "Hourly"
                                            If ls_hourlyar = "" Then
                                                ls_hourlyar = "{TransactionArchive.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionArchive.PayID})"
                                            Else
                                                ls_hourlyar = ls_hourlyar & " or ({TransactionArchive.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionArchive.PayID}))"
                                            End If
                                        Case "Cost + Percentage", "Cost + Fixed Fee"
                                            If ls_costplusinv = "" Then
                                                ls_costplusinv = "{TransactionArchive.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionArchive.PayID})"
                                            Else
                                                ls_costplusinv = ls_costplusinv & " or ({TransactionArchive.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionArchive.PayID}))"
                                            End If
                                        Case Else
                                            If ls_archiveinv = "" Then
                                                ls_archiveinv = "{TransactionArchive.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionArchive.PayID})"
                                            Else
                                                ls_archiveinv = ls_archiveinv & " or ({TransactionArchive.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionArchive.PayID}))"
                                            End If
                                    End Select
                                End If
                                If ls_Multiple = "" Then
                                    ls_Multiple = "TransactionInvNum = '" & ls_InvPrinted & "'"
                                Else
                                    ls_Multiple = ls_Multiple & " or TransactionInvNum = '" & ls_InvPrinted & "'"
                                End If
                            ' Catches "Fixed" together with every contract type not named above,
                            ' including the empty string.
                            Case Else
                                If ls_Fixed = "" Then
                                    ls_Fixed = "{TransactionTable.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionTable.PayID})"
                                Else
                                    ls_Fixed = ls_Fixed & " or ({TransactionTable.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionTable.PayID}))"
                                End If
                                If ls_Multiple = "" Then
                                    ls_Multiple = "TransactionInvNum = '" & ls_InvPrinted & "'"
                                Else
                                    ls_Multiple = ls_Multiple & " or TransactionInvNum = '" & ls_InvPrinted & "'"
                                End If
                        End Select
                    ' For custom invoices, only voids are grouped by contract type. Every other
                    ' custom invoice is grouped by its own report file from the InvFile column.
                    Case "CUSTOM"
                        If (CType(gridIR.Items(li_cnt).FindControl("ChkIsVoid"), CheckBox)).Checked = True Then
                            ls_VoidType = ls_ConType
                            ls_ConType = "Void"
                        End If
                        Select Case ls_ConType
                            Case "Void"
                                If lb_ManualVoid = "-1" Then
                                    If ls_voidinv = "" Then
                                        ls_voidinv = "{TransactionArchive.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionArchive.PayID})"
                                    Else
                                        ls_voidinv = ls_voidinv & " or ({TransactionArchive.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionArchive.PayID}))"
                                    End If
                                    ' ls_ReportFileTmp is overwritten for each manual void, so
                                    ' after the loop it holds the choice made for the last one.
                                    ' IsLateFeeInvoice is compared numerically with 0 to choose
                                    ' between the two void layouts.
                                    If ls_LateFee = 0 Then
                                        ls_ReportFileTmp = "Manual Invoices\Manual Void Invoice.rpc"
                                    Else
                                        ls_ReportFileTmp = "Manual Invoices\Finance Charge Void Invoice.rpc"
                                    End If
                                Else
                                    Select Case ls_VoidType
                                        Case "Fixed"
                                            If ls_fixedar = "" Then
                                                ls_fixedar = "{TransactionArchive.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionArchive.PayID})"
                                            Else
                                                ls_fixedar = ls_fixedar & " or ({TransactionArchive.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionArchive.PayID}))"
                                            End If
                                        Case "JOINT"
                                            If ls_JointInv = "" Then
                                                ls_JointInv = "{TransactionArchive.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionArchive.PayID})"
                                            Else
                                                ls_JointInv = ls_JointInv & " or ({TransactionArchive.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionArchive.PayID}))"
                                            End If
                                        Case "Hourly"
                                            If ls_hourlyar = "" Then
                                                ls_hourlyar = "{TransactionArchive.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionArchive.PayID})"
                                            Else
                                                ls_hourlyar = ls_hourlyar & " or ({TransactionArchive.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionArchive.PayID}))"
                                            End If
                                        Case "Cost + Percentage", "Cost + Fixed Fee"
                                            If ls_costplusinv = "" Then
                                                ls_costplusinv = "{TransactionArchive.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionArchive.PayID})"
                                            Else
                                                ls_costplusinv = ls_costplusinv & " or ({TransactionArchive.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionArchive.PayID}))"
                                            End If
                                        Case Else
                                            If ls_archiveinv = "" Then
                                                ls_archiveinv = "{TransactionArchive.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionArchive.PayID})"
                                            Else
                                                ls_archiveinv = ls_archiveinv & " or ({TransactionArchive.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionArchive.PayID}))"
                                            End If
                                    End Select
                                End If
                                If ls_Multiple = "" Then
                                    ls_Multiple = "TransactionInvNum = '" & ls_InvPrinted & "'"
                                Else
                                    ls_Multiple = ls_Multiple & " or TransactionInvNum = '" & ls_InvPrinted & "'"
                                End If

                            Case Else
                                ' The first custom row seen simply claims slot 1 for its report
                                ' file.
                                If li_Max = 0 Then
                                    li_Max = 1
                                    ls_ReportType(1) = Trim(ls_InvFile)
                                Else
                                    ' Scans from slot 1 until it finds either the same file name
                                    ' or an empty slot, then steps back one. For example, with
                                    ' slot 1 = "A.rpt" and slot 2 = "B.rpt", "B.rpt" stops after
                                    ' checking slot 2 and li_Max returns to 2. "C.rpt" stops at
                                    ' empty slot 3 and is written there.
                                    li_Max = 1
                                    ls_TmpField = "DUMMY"
                                    Do While ls_TmpField <> ""
                                        ls_TmpField = Trim(ls_ReportType(li_Max))
                                        If ls_TmpField = Trim(ls_InvFile) Then ls_TmpField = ""
                                        li_Max = li_Max + 1
                                    Loop
                                    li_Max = li_Max - 1
                                    ls_ReportType(li_Max) = Trim(ls_InvFile)
                                End If
                                ' ls_SelArr(i) holds the formula for the report file in
                                ' ls_ReportType(i). An untouched slot is Nothing, which VB treats
                                ' as equal to "", so the first clause starts a new formula.
                                If ls_SelArr(li_Max) = "" Then
                                    ls_SelArr(li_Max) = "{TransactionTable.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionTable.PayID})"
                                Else
                                    ls_SelArr(li_Max) = ls_SelArr(li_Max) & " or ({TransactionTable.TransactionInvNum} = '" & ls_InvPrinted & "' AND IsNull({TransactionTable.PayID}))"
                                End If
                                If ls_Multiple = "" Then
                                    ls_Multiple = "TransactionInvNum = '" & ls_InvPrinted & "'"
                                Else
                                    ls_Multiple = ls_Multiple & " or TransactionInvNum = '" & ls_InvPrinted & "'"
                                End If

                        End Select

                End Select
                ' The print stamp is written per selected row inside the loop, before any report
                ' is produced.
                If PreviewOrPrint = "PRINT" Then
                    ' Any failure of the update is swallowed, so a row that cannot be stamped
                    ' neither stops the loop nor blocks the printing that follows.
                    Try
                        ' The two branches differ only in how the date literal is delimited:
                        ' quotes for the SQL provider, and # delimiters, the Access-style SQL date
                        ' form, for anything else.
                        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then

                            ls_CText = "UPDATE TransactionTable "

                            ' The server's local time is converted to UTC before formatting, so
                            ' LastPrintedOn is stored in UTC.
                            ls_CText = ls_CText & " SET TransactionTable.LastPrintedOn = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "' "

                            ' Single quotes in the invoice number are doubled so they stay inside
                            ' the string literal.
                            ls_CText = ls_CText & " WHERE TransactionTable.TransactionInvNum = '" & Replace(ls_InvPrinted, "'", "''") & "';"
                            gf_ExecuteQuery(Session("cnGlobal"), ls_CText)

                        Else
                            ls_CText = "UPDATE TransactionTable "

                            ls_CText = ls_CText & " SET TransactionTable.LastPrintedOn = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "

                            ls_CText = ls_CText & " WHERE TransactionTable.TransactionInvNum = '" & Replace(ls_InvPrinted, "'", "''") & "';"
                            gf_ExecuteQuery(Session("cnGlobal"), ls_CText)
                        End If
                    Catch ex As Exception
                    End Try
                End If
            End If
        Next

        ' Printing happens only after every grid row has been grouped, with one call per non-empty
        ' group.
        Select Case PreviewOrPrint
            Case "PRINT"
                Dim hsProjectTypeInv As Hashtable

                hsProjectTypeInv = New Hashtable

                ' Fills the table with template file names stored under keys such as
                ' "ls_REPORTS_FIXEDINV".
                ff_getInvoiceTemplatesIntoHasTable(hsProjectTypeInv)

                ' Each standard group is printed with its own template key. A key missing from the
                ' table yields Nothing, and fp_PrintBillsActual would then throw when it calls
                ' Contains on the file name.
                If ls_InvFilterj <> "" Then
                    fp_PrintBillsActual("JOINT", ls_InvFilterj, "PR", hsProjectTypeInv("ls_REPORTS_JOINTINV"))
                End If
                If ls_Fixed <> "" Then
                    fp_PrintBillsActual("FIXED", ls_Fixed, "PR", hsProjectTypeInv("ls_REPORTS_FIXEDINV"))
                End If
                If ls_Hourly <> "" Then
                    fp_PrintBillsActual("HOURLY", ls_Hourly, "PR", hsProjectTypeInv("ls_REPORTS_HOURLYINV"))
                End If
                If ls_CostPlus <> "" Then
                    fp_PrintBillsActual("COSTPLUS", ls_CostPlus, "PR", hsProjectTypeInv("ls_REPORTS_COSTPLUSINV"))
                End If
                If ls_HNTE <> "" Then
                    fp_PrintBillsActual("HNTE", ls_HNTE, "PR", hsProjectTypeInv("ls_REPORTS_HNTEINV"))
                End If
                If ls_Percentage <> "" Then
                    fp_PrintBillsActual("PERCENTAGE", ls_Percentage, "PR", hsProjectTypeInv("ls_REPORTS_PERCENTAGEINV"))
                End If
                If ls_Recurring <> "" Then
                    fp_PrintBillsActual("RECURRING", ls_Recurring, "PR", hsProjectTypeInv("ls_REPORTS_RECURRINGINV"))
                End If
                If ls_RNTE <> "" Then
                    fp_PrintBillsActual("RNTE", ls_RNTE, "PR", hsProjectTypeInv("ls_REPORTS_RNTEINV"))
                End If
                If ls_Marketing <> "" Then
                    fp_PrintBillsActual("MARKETING", ls_Marketing, "PR", hsProjectTypeInv("ls_REPORTS_MARKETINGINV"))
                End If
                If ls_Overhead <> "" Then
                    fp_PrintBillsActual("OVERHEAD", ls_Overhead, "PR", hsProjectTypeInv("ls_REPORTS_OVERHEADINV"))
                End If

                ' Custom groups are printed in the order their report files were first seen,
                ' pairing each formula with the file name in the same slot. The loop stops at the
                ' first empty slot.
                For li_Max = 1 To 200
                    If ls_SelArr(li_Max) = "" Then Exit For
                    fp_PrintBillsActual("CUSTOM", ls_SelArr(li_Max), "PR", Trim(ls_ReportType(li_Max)))
                Next
        End Select


    End Sub

    ''' <summary>
    ''' Builds the full template path and the draft parameter, then records filterstring in
    ''' ViewState for later use. contype and PreviewOrPrint are accepted for the caller's sake.
    ''' </summary>
    Private Sub fp_PrintBillsActual(ByVal contype As String, ByVal filterstring As String, ByVal PreviewOrPrint As String, ByVal Reportfilename As String)
        Dim ln_RetVal As Short
        Dim ls_ReportFile As String

        Dim strParamName(1) As String
        Dim strParamValue(1) As String

        ' A bare file name gets a leading backslash so it can be joined to the invoices folder.
        ' For example, "Fixed.rpt" becomes "\Fixed.rpt".
        If Reportfilename.Contains("\") = False Then
            Reportfilename = "\" + Reportfilename
        End If

        ls_ReportFile = Session("InvoicesPath") & Reportfilename
        ' Joining a folder that already ends in a backslash to a name that starts with one gives
        ' "\\". For example, "C:\Inv\" & "\Fixed.rpt" collapses to "C:\Inv\Fixed.rpt". Every
        ' double backslash in the string is reduced in the same way.
        ls_ReportFile = ls_ReportFile.Replace("\\", "\")

        ln_RetVal = 0
        ' Both branches set the same parameter name and differ only in the value, which follows
        ' the draft checkbox. ln_RetVal ends up as 1 either way.
        If chkDraftInv.Checked = True Then
            strParamValue(0) = "True"
            strParamName(0) = "BRINOMEX_SHOW_DRAFT"
            ln_RetVal = 1
        Else
            strParamValue(0) = "False"
            strParamName(0) = "BRINOMEX_SHOW_DRAFT"
            ln_RetVal = 1
        End If

        'Added OR Condition from the Aproved Invoices
        If Me.ViewState("IR_SelectionFormulaMultipeInv").ToString.Contains(filterstring) = False Then
            ' The Contains test works on substrings, so a filter already stored, or one that
            ' appears inside text already stored, is not added again. Each addition is followed by
            ' " or ", so after two groups the entry reads "F1 or F2 or " with a trailing " or ".
            Me.ViewState("IR_SelectionFormulaMultipeInv") += filterstring
            Me.ViewState("IR_SelectionFormulaMultipeInv") += " or "
        End If

    End Sub

End Class
