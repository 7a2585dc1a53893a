' Restores a saved query row into the report filter controls of the MoreReports page. fp_SetAll
' reads one QUERY row by ID through the session connection and copies its flags into checkboxes
' and option buttons. It stops early for legacy rows. Otherwise it selects each filter's field
' combo first, calls fp_FillCombos so the value controls match that field, and only then writes
' the saved range or discrete values. Changing that order can leave the values aimed at controls
' that are not yet filled.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' OptQSa and OptQSo receive the QSand and QSOn columns at the end of fp_SetAll, and chkAppend
    ''' and txtQuery receive QueryAppend and QueryString.
    ''' </summary>
    Protected WithEvents OptQSa As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents OptQSo As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents chkAppend As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtQuery As Global.System.Web.UI.WebControls.TextBox

    ''' <summary>
    ''' Only row 0 of the result is read. When the lookup returns Nothing or no rows, no control is
    ''' touched.
    ''' </summary>
    Public Sub fp_SetAll(ByVal pID As String)
        Dim iCmbValue As String
        Dim iCmbValue2 As String
        Dim iCnGlobal As OleDbConnection = Session.Item("CnGlobal")
        Dim iDataTable As New DataTable
        iDataTable = gf_GetDataTable2(iCnGlobal, "SELECT * FROM QUERY WHERE QueryID=" & gf_AppendSQLInsertString(pID, "GUID", Session.Item("gs_DataProvider")))
        If Not iDataTable Is Nothing AndAlso iDataTable.Rows.Count > 0 Then
            ' Concatenating with "" turns a DBNull column into an empty string instead of raising
            ' a cast error. The same idiom is used for every nullable text column below.
            txtQuery.Text = iDataTable.Rows(0)("QueryString") & ""
            ' These boolean columns are converted directly with no empty fallback, unlike the
            ' QnNot columns further down, so they need non-null values.
            chkAppend.Checked = iDataTable.Rows(0)("QueryAppend")
            chk1.Checked = iDataTable.Rows(0)("Q1On")
            opt1a.Checked = iDataTable.Rows(0)("Q1And")

            ' When IsLegacy reads as the text "-1", only the query text, the append flag and
            ' filter 1's on/and flags are restored. Every other control keeps its current state.
            If iDataTable.Rows(0)("IsLegacy") & "" = "-1" Then
                Exit Sub
            End If

            ' An empty Q1Field selects the "None" item, so the combo needs an item with that
            ' value.
            cmbField1.SelectedValue = IIf(iDataTable.Rows(0)("Q1Field") & "" = "", "None", iDataTable.Rows(0)("Q1Field"))
            If iDataTable.Rows(0)("Q1From").ToString <> "" Then
                Dim tmpDateValue As Date = iDataTable.Rows(0)("Q1From")
                ' Month and day are assigned as numbers and become unpadded strings, so month 3
                ' and day 7 select the items "3" and "7".
                ddFromMonth1.SelectedValue = tmpDateValue.Month
                ddFromDay1.SelectedValue = tmpDateValue.Day
                ' The year is applied only when the year list holds it. Otherwise the year dropdown
                ' keeps its current selection, while month and day are still set.
                If ddFromYear1.Items.FindByValue(CStr(tmpDateValue.Year)) IsNot Nothing Then
                    ddFromYear1.SelectedValue = tmpDateValue.Year
                End If
            End If
            ' The To date mirrors the From date, including the year-list check.
            If iDataTable.Rows(0)("Q1To").ToString <> "" Then
                Dim tmpDateValue As Date = iDataTable.Rows(0)("Q1To")
                ddToMonth1.SelectedValue = tmpDateValue.Month
                ddToDay1.SelectedValue = tmpDateValue.Day
                If ddToYear1.Items.FindByValue(CStr(tmpDateValue.Year)) IsNot Nothing Then
                    ddToYear1.SelectedValue = tmpDateValue.Year
                End If
            End If


            ' Filter 2 is restored exactly like filter 1.
            chk2.Checked = iDataTable.Rows(0)("Q2On")
            opt2a.Checked = iDataTable.Rows(0)("Q2And")
            cmbField2.SelectedValue = IIf(iDataTable.Rows(0)("Q2Field") & "" = "", "None", iDataTable.Rows(0)("Q2Field"))
            If iDataTable.Rows(0)("Q2From").ToString <> "" Then
                Dim tmpDateValue As Date = iDataTable.Rows(0)("Q2From")
                ddFromMonth2.SelectedValue = tmpDateValue.Month
                ddFromDay2.SelectedValue = tmpDateValue.Day
                If ddFromYear2.Items.FindByValue(CStr(tmpDateValue.Year)) IsNot Nothing Then
                    ddFromYear2.SelectedValue = tmpDateValue.Year
                End If
            End If
            If iDataTable.Rows(0)("Q2To").ToString <> "" Then
                Dim tmpDateValue As Date = iDataTable.Rows(0)("Q2To")
                ddToMonth2.SelectedValue = tmpDateValue.Month
                ddToDay2.SelectedValue = tmpDateValue.Day
                If ddToYear2.Items.FindByValue(CStr(tmpDateValue.Year)) IsNot Nothing Then
                    ddToYear2.SelectedValue = tmpDateValue.Year
                End If
            End If
            chk3.Checked = iDataTable.Rows(0)("Q3On")
            chk4.Checked = iDataTable.Rows(0)("Q4On")
            chk5.Checked = iDataTable.Rows(0)("Q5On")
            chk6.Checked = iDataTable.Rows(0)("Q6On")
            chk7.Checked = iDataTable.Rows(0)("Q7On")
            chk8.Checked = iDataTable.Rows(0)("Q8On")

            Opt3a.Checked = iDataTable.Rows(0)("Q3And")
            Opt4a.Checked = iDataTable.Rows(0)("Q4And")
            Opt5a.Checked = iDataTable.Rows(0)("Q5And")
            Opt6a.Checked = iDataTable.Rows(0)("Q6And")
            Opt7a.Checked = iDataTable.Rows(0)("Q7And")
            Opt8a.Checked = iDataTable.Rows(0)("Q8And")
            ' An empty QnNot column gives False. Otherwise the stored value itself is assigned.
            chkNOT1.Checked = IIf(iDataTable.Rows(0)("Q1Not") & "" = "", False, iDataTable.Rows(0)("Q1Not"))
            chkNOT2.Checked = IIf(iDataTable.Rows(0)("Q2Not") & "" = "", False, iDataTable.Rows(0)("Q2Not"))
            chkNOT3.Checked = IIf(iDataTable.Rows(0)("Q3Not") & "" = "", False, iDataTable.Rows(0)("Q3Not"))
            chkNOT4.Checked = IIf(iDataTable.Rows(0)("Q4Not") & "" = "", False, iDataTable.Rows(0)("Q4Not"))
            chkNOT5.Checked = IIf(iDataTable.Rows(0)("Q5Not") & "" = "", False, iDataTable.Rows(0)("Q5Not"))
            chkNOT6.Checked = IIf(iDataTable.Rows(0)("Q6Not") & "" = "", False, iDataTable.Rows(0)("Q6Not"))
            chkNOT7.Checked = IIf(iDataTable.Rows(0)("Q7Not") & "" = "", False, iDataTable.Rows(0)("Q7Not"))
            chkNOT8.Checked = IIf(iDataTable.Rows(0)("Q8Not") & "" = "", False, iDataTable.Rows(0)("Q8Not"))

            ' Field 3 uses an If block where fields 4 to 6 use IIf, but both give the same
            ' selection.
            If iDataTable.Rows(0)("Q3Field") & "" = "" Then
                cmbField3.SelectedValue = "None"
            Else
                cmbField3.SelectedValue = iDataTable.Rows(0)("Q3Field").ToString
            End If
            If cmbField3.SelectedValue <> "None" Then
                ' Filling happens here, right after the field is chosen, for fields 3 to 6. The
                ' range branch in the loop below calls fp_FillCombos again for the same combo.
                fp_FillCombos(cmbField3)
            End If
            cmbField4.SelectedValue = IIf(iDataTable.Rows(0)("Q4Field") & "" = "", "None", iDataTable.Rows(0)("Q4Field"))
            If cmbField4.SelectedValue <> "None" Then
                fp_FillCombos(cmbField4)
            End If
            cmbField5.SelectedValue = IIf(iDataTable.Rows(0)("Q5Field") & "" = "", "None", iDataTable.Rows(0)("Q5Field"))
            If cmbField5.SelectedValue <> "None" Then
                fp_FillCombos(cmbField5)
            End If
            cmbField6.SelectedValue = IIf(iDataTable.Rows(0)("Q6Field") & "" = "", "None", iDataTable.Rows(0)("Q6Field"))
            If cmbField6.SelectedValue <> "None" Then
                fp_FillCombos(cmbField6)
            End If

            ' Fields 7 and 8 are stored as "left^right". The right part is passed through
            ' gf_GetReportFieldEasyName and rejoined, so "X^Y" selects "X^" followed by the
            ' returned name. Any value other than "" or "^" must contain a "^", because element 1
            ' of the split is read.
            iCmbValue = iDataTable.Rows(0)("Q7Field") & ""
            If iCmbValue = "" Or iCmbValue = "^" Then
                cmbField7.SelectedValue = "None"
            Else
                Dim iFieldName As String = ""
                iFieldName = gf_GetReportFieldEasyName(iDataTable.Rows(0)("Q7Field").ToString.Split("^")(1) & "", iFieldName)
                iCmbValue = iDataTable.Rows(0)("Q7Field").ToString.Split("^")(0) & "^" & iFieldName
                cmbField7.SelectedValue = iCmbValue
            End If

            ' Field 8 follows the same "left^right" handling as field 7.
            iCmbValue2 = iDataTable.Rows(0)("Q8Field") & ""
            If iCmbValue2 = "" Or iCmbValue2 = "^" Then
                cmbField8.SelectedValue = "None"
            Else
                Dim iFieldName As String = ""
                iFieldName = gf_GetReportFieldEasyName(iDataTable.Rows(0)("Q8Field").ToString.Split("^")(1) & "", iFieldName)
                iCmbValue2 = iDataTable.Rows(0)("Q8Field").ToString.Split("^")(0) & "^" & iFieldName
                cmbField8.SelectedValue = iCmbValue2
            End If

            ' Filters 3 to 6 share one path. Combos are named with cont and text and option
            ' controls with cont - 2, so cont = 5 finds cmbField5, cmbFrom5 and cmbTo5 alongside
            ' TxtFrom3, TxtTo3, txtDiscrete3 and OptDiscrete3.
            For cont = 3 To 6
                Dim cmbField As New DropDownList
                Dim cmbFrom As New DropDownList
                Dim cmbTo As New DropDownList
                Dim txtFrom As New TextBox
                Dim txtTo As New TextBox
                Dim txtDiscrete As New TextBox
                Dim optDiscrete As New RadioButton
                Dim cmbField_Name As String = "cmbField" & cont
                Dim cmbFrom_Name As String = "cmbFrom" & (cont)
                ' The subtraction binds tighter than &, so cont - 2 is computed before it is
                ' appended to the name.
                Dim txtFrom_Name As String = "TxtFrom" & cont - 2
                Dim txtDiscrete_Name As String = "txtDiscrete" & cont - 2
                Dim optDiscrete_Name As String = "OptDiscrete" & cont - 2

                cmbField = CType(FindControl(cmbField_Name), DropDownList)
                cmbFrom = CType(FindControl(cmbFrom_Name), DropDownList)
                txtFrom = CType(FindControl(txtFrom_Name), TextBox)
                txtDiscrete = CType(FindControl(txtDiscrete_Name), TextBox)
                optDiscrete = CType(FindControl(optDiscrete_Name), RadioButton)

                ' The To controls are found by swapping "From" for "To" in the names, e.g.
                ' "cmbFrom4" becomes "cmbTo4" and "TxtFrom2" becomes "TxtTo2".
                cmbTo = CType(FindControl(cmbFrom_Name.Replace("From", "To")), DropDownList)
                txtTo = CType(FindControl(txtFrom_Name.Replace("From", "To")), TextBox)

                If cmbField.SelectedValue <> "None" Then
                    ' A range is marked only on the From column, with the "BRINOMEX_RANGE^"
                    ' prefix. The To column holds the bare value, so only From is stripped.
                    If iDataTable.Rows(0)("Q" & cont & "From").ToString.Contains("BRINOMEX_RANGE^") Then

                        fp_FillCombos(cmbField)
                        ' The visibility of cmbFrom, as left after fp_FillCombos, decides whether
                        ' the range goes back into the dropdown pair or the text box pair.
                        If cmbFrom.Visible = True Then
                            Try
                                ' Takes the text between the first "." and the first "}" of the
                                ' stored field. For "{T.Amount}", "." is at 2 and "}" at 9, so the
                                ' substring starts at 3 with length 6 and gives "Amount".
                                Dim tmpSubString As String = iDataTable.Rows(0)("Q" & cont & "Field").Substring(iDataTable.Rows(0)("Q" & cont & "Field").IndexOf(".") + 1, iDataTable.Rows(0)("Q" & cont & "Field").IndexOf("}") - iDataTable.Rows(0)("Q" & cont & "Field").IndexOf(".") - 1)
                                ' The From value, with its prefix removed, is passed with that
                                ' field name to gf_GetFieldValue, and the result is selected. The
                                ' To value is handled the same way, without a prefix to remove.
                                cmbFrom.SelectedValue = gf_GetFieldValue(tmpSubString, iDataTable.Rows(0)("Q" & cont & "From").ToString.Replace("BRINOMEX_RANGE^", ""))
                                cmbTo.SelectedValue = gf_GetFieldValue(tmpSubString, iDataTable.Rows(0)("Q" & cont & "To").ToString)
                            Catch ex As Exception

                            End Try
                        Else
                            txtFrom.Text = iDataTable.Rows(0)("Q" & cont & "From").ToString.Replace("BRINOMEX_RANGE^", "")
                            txtTo.Text = iDataTable.Rows(0)("Q" & cont & "To").ToString
                        End If
                    Else
                        ' A From value with neither marker leaves the range and discrete controls
                        ' untouched.
                        If iDataTable.Rows(0)("Q" & cont & "From").ToString.Contains("BRINOMEX_DISCRETE^") Then
                            Dim iCase As Boolean = False
                            ' The marker stays as the first element, e.g. "BRINOMEX_DISCRETE^a^b"
                            ' gives {"BRINOMEX_DISCRETE", "a", "b"}. The third argument is left at
                            ' its default and case is passed as False.
                            Dim str() As String = iDataTable.Rows(0)("Q" & cont & "From").ToString.Split("^")
                            fp_SetDiscreteFilters(str, txtDiscrete, , optDiscrete, iCase)
                        End If
                    End If
                End If
            Next cont

            ' Filters 7 and 8 use TxtFrom5/TxtTo5 and TxtFrom6/TxtTo6. Their ranges always go into
            ' text boxes, with no dropdown-pair branch.
            If cmbField7.SelectedValue <> "None" Then
                fp_FillCombos(cmbField7)
                If iDataTable.Rows(0)("Q7From").ToString.Contains("BRINOMEX_RANGE^") Then
                    TxtFrom5.Text = iDataTable.Rows(0)("Q7From").ToString.Replace("BRINOMEX_RANGE^", "")
                    TxtTo5.Text = iDataTable.Rows(0)("Q7To").ToString
                Else
                    If iDataTable.Rows(0)("Q7From").ToString.Contains("BRINOMEX_DISCRETE^") Then
                        Dim iCase As Boolean = False
                        Dim str() As String = iDataTable.Rows(0)("Q7From").ToString.Split("^")
                        fp_SetDiscreteFilters(str, txtDiscrete5, , OptDiscrete5, iCase)
                    End If
                End If
            End If
            ' Filter 8 mirrors filter 7, using the controls numbered 6.
            If cmbField8.SelectedValue <> "None" Then
                fp_FillCombos(cmbField8)
                If iDataTable.Rows(0)("Q8From").ToString.Contains("BRINOMEX_RANGE^") Then
                    TxtFrom6.Text = iDataTable.Rows(0)("Q8From").ToString.Replace("BRINOMEX_RANGE^", "")
                    TxtTo6.Text = iDataTable.Rows(0)("Q8To").ToString
                Else
                    If iDataTable.Rows(0)("Q8From").ToString.Contains("BRINOMEX_DISCRETE^") Then
                        Dim iCase As Boolean = False
                        Dim str() As String = iDataTable.Rows(0)("Q8From").ToString.Split("^")
                        fp_SetDiscreteFilters(str, txtDiscrete6, , OptDiscrete6, iCase)
                    End If
                End If
            End If

            ' QSand and QSOn are converted directly, so they also need non-null values.
            OptQSa.Checked = iDataTable.Rows(0)("QSand")
            OptQSo.Checked = iDataTable.Rows(0)("QSOn")
            ' The date-range selections are restored last, and a null column gives an empty
            ' string.
            cmbDate1.Text = iDataTable.Rows(0)("Q1DateRange") & ""
            cmbDate2.Text = iDataTable.Rows(0)("Q2DateRange") & ""

        End If
    End Sub


End Class
