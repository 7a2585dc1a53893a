' Provides a discrete-item picker for report filters. Each "select items" button n (1 to 6) is
' paired with field combo cmbField(n+2). Its click opens a floating panel whose grid lists
' candidate values for the chosen field, queried through fp_SetSQL over the session connection and
' cached as table "_SelectItem n" in Session("ds_Filters"). Session("CurrentCombo") records which
' button's grid is open, so paging and a second click know which cached table to use. Clicking the
' same button again hides the panel, and fp_FinalizeSelection writes the tick boxes back into the
' table's Sel column and shows a count, dropping the table when nothing is ticked.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports Microsoft.VisualBasic
Imports System
Imports System.Math
Imports System.data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI.WebControls
Imports System.Collections.Generic
Imports System.Linq
Imports System.Xml.Serialization
Imports System.Web.UI.DataVisualization.Charting

Partial Public Class MoreReports
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Runs pSQL through an OleDb adapter on the caller's open connection and returns the rows as a
    ''' new DataTable that belongs to no DataSet. If the fill throws after the adapter exists, the
    ''' empty Catch swallows the error and the function returns Nothing, so callers must be ready
    ''' for a null table.
    ''' </summary>
    Function gf_GetDataTable_NoDataSet(ByVal pSQL As String, ByRef pConn As OleDb.OleDbConnection) As DataTable
        Dim adp As OleDb.OleDbDataAdapter
        Try
            Dim dt As New DataTable
            adp = New OleDb.OleDbDataAdapter(pSQL, pConn)
            ' BeginLoadData and EndLoadData turn off notifications, index upkeep and constraint
            ' checks during Fill. They are turned back on once all rows are in.
            dt.BeginLoadData()
            adp.Fill(dt)
            dt.EndLoadData()
            Return dt
        Catch ex As Exception
        Finally
            adp.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' For the header row only, each header cell's text is handed to fp_CustomLabelFieldHeadings.
    ''' Item and data rows pass through untouched.
    ''' </summary>
    Protected Sub gridSI_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridSI.ItemDataBound
        Dim i As Int32
        If e.Item.ItemType = ListItemType.Header Then
            For i = 0 To e.Item.Cells.Count - 1
                If Not e.Item.Cells(i).Text Is Nothing Then
                    fp_CustomLabelFieldHeadings(e.Item.Cells(i).Text)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Pages the item grid by rebuilding it from the cached table of whichever button opened it. No
    ''' database query runs here, and the tick boxes on the page being left are not written back.
    ''' </summary>
    Protected Sub Grid_SelectItems_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridSI.PageIndexChanged
        ' Any failing statement is skipped and the next one runs. For example, if CurrentCombo is
        ' missing or not 1 to 6, strTableName stays Nothing and the later lookups fail quietly
        ' rather than raising.
        On Error Resume Next
        'Select Case
        Dim strTableName As String
        ' fp_ShowFilterGrid stores CurrentCombo as an integer from 1 to 6, so ToString yields "1"
        ' to "6" and selects the matching "_SelectItem" table.
        Select Case Session("CurrentCombo").ToString()
            Case "1"
                strTableName = "_SelectItem1"
            Case "2"
                strTableName = "_SelectItem2"
            Case "3"
                strTableName = "_SelectItem3"
            Case "4"
                strTableName = "_SelectItem4"
            Case "5"
                strTableName = "_SelectItem5"
            Case "6"
                strTableName = "_SelectItem6"
        End Select

        ' The new page index has to be set before the grid is bound, or the old page would be
        ' rendered.
        gridSI.CurrentPageIndex = e.NewPageIndex
        ' fp_MakeGridColumns appends bound columns to gridSI; it does not clear existing ones.
        fp_MakeGridColumns(CType(Session("ds_Filters"), DataSet).Tables(strTableName))
        BindGrid(gridSI, CType(Session("ds_Filters"), DataSet).Tables(strTableName))
        ' Clearing SelectedIndex stops a row highlight from carrying over to the same position on
        ' the new page.
        gridSI.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' Each select-items button handler just forwards the clicked button to fp_ShowFilterGrid,
    ''' which works out everything from the button's ID.
    ''' </summary>
    Protected Sub btnSelectItems1_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSelectItems1.Click
        fp_ShowFilterGrid(sender)
    End Sub
    ''' <summary>
    ''' Toggles the item panel for the clicked button. A second click on the same button closes the
    ''' panel and saves the ticks. Any other click opens the panel and binds the grid, either from
    ''' the session cache or from a fresh query.
    ''' </summary>
    Sub fp_ShowFilterGrid(ByVal Sender As Object)
        Dim blnSwitchPanel As Boolean
        Dim strComboTable As String
        Dim strComboFieldName As String
        Dim strComboExTable As String
        Dim strDataTableName As String
        Dim strField As String
        Dim strFieldDateTime As String
        Dim strNextCombo As String
        Dim blnClearLowerCombos As Boolean
        Dim blnLabelLookup As Boolean
        Dim dt As DataTable
        Dim txtFrom As WebControl
        Dim txtTo As WebControl

        ' The button's last character is its row number; for example, "btnSelectItems3" gives "3".
        strNextCombo = Sender.ID.Substring(Sender.ID.Length - 1, 1)
        Select Case strNextCombo
            Case "1"
                ' Button n belongs to field combo cmbField(n+2). With no field chosen, or "None"
                ' chosen, there is nothing to list, so the click does nothing.
                If cmbField3.Text = "" Or cmbField3.Text = "None" Then
                    Exit Sub
                End If
            Case "2"
                If cmbField4.Text = "" Or cmbField4.Text = "None" Then
                    Exit Sub
                End If
            Case "3"
                If cmbField5.Text = "" Or cmbField5.Text = "None" Then
                    Exit Sub
                End If
            Case "4"
                If cmbField6.Text = "" Or cmbField6.Text = "None" Then
                    Exit Sub
                End If
            Case "5"
                If cmbField7.Text = "" Or cmbField7.Text = "None" Then
                    Exit Sub
                End If
            Case "6"
                If cmbField8.Text = "" Or cmbField8.Text = "None" Then
                    Exit Sub
                End If
        End Select

        If Session("CurrentCombo") IsNot Nothing Then
            ' Decides whether the click comes from a button other than the one whose grid is open.
            ' With CurrentCombo = 2, clicking btnSelectItems4 gives an ID that does not end in
            ' "2", so blnSwitchPanel becomes True. When CurrentCombo is absent, the flag keeps its
            ' default False.
            blnSwitchPanel = Not Sender.ID.ToString.EndsWith(Session("CurrentCombo").ToString)
        End If

        ' Only a repeat click on the button whose grid is already showing closes the panel. A
        ' click from another button reopens the panel with that button's items instead.
        If pnlgrid.Style("display") = "block" And blnSwitchPanel = False Then
            pnlgrid.Style.Add("display", "none")
            ' Closing the panel is the only point where the grid's ticks are copied into the
            ' cached table.
            fp_FinalizeSelection(Sender.ID)
        Else

            pnlgrid.Style.Add("display", "block")
            ' The panel is placed from pixel offsets held in two hidden fields; the code here
            ' never sets those fields.
            pnlgrid.Style.Add("top", hdnFieldPanelGridTop.Value.ToString & "px")
            pnlgrid.Style.Add("left", hdnFieldPanelGridLeft.Value.ToString & "px")
            gridSI.DataSource = Nothing

            ' The five-element array is replaced whole by fp_SetSQL's result further down.
            Dim arrSQLParts(4) As String

            Select Case strNextCombo
                Case "1"
                    ' From here on, strNextCombo holds the field combo's number (n+2) rather than
                    ' the button's number. That number is what gets passed to fp_SetSQL.
                    strNextCombo = "3"
                    strComboFieldName = cmbField3.SelectedItem.Text.Trim
                    strField = cmbField3.ID
                    strComboTable = "_SelectItem1"
                    ' Recording the open button here lets paging and the next click find the right
                    ' table, even when the cached path exits early below.
                    Session("CurrentCombo") = 1
                    ' If the table for this button was cached earlier, it is rebound as it stands,
                    ' so earlier ticks in its Sel column reappear. No query runs in that case.
                    If CType(Session("ds_Filters"), DataSet) IsNot Nothing Then
                        If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1") IsNot Nothing Then
                            fp_MakeGridColumns(CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1"))
                            gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1")
                            gridSI.DataBind()
                            Exit Sub
                        End If
                    End If
                Case "2"
                    strNextCombo = "4"
                    strComboFieldName = cmbField4.SelectedItem.Text.Trim
                    strField = cmbField4.ID
                    strComboTable = "_SelectItem2"
                    Session("CurrentCombo") = 2
                    If CType(Session("ds_Filters"), DataSet) IsNot Nothing Then
                        If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2") IsNot Nothing Then
                            fp_MakeGridColumns(CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2"))
                            gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2")
                            gridSI.DataBind()
                            Exit Sub
                        End If
                    End If
                Case "3"
                    strNextCombo = "5"
                    strComboFieldName = cmbField5.SelectedItem.Text.Trim
                    strField = cmbField5.ID
                    strComboTable = "_SelectItem3"
                    Session("CurrentCombo") = 3
                    If CType(Session("ds_Filters"), DataSet) IsNot Nothing Then
                        If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3") IsNot Nothing Then
                            fp_MakeGridColumns(CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3"))
                            gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3")
                            gridSI.DataBind()
                            Exit Sub
                        End If
                    End If
                Case "4"
                    strNextCombo = "6"
                    strComboFieldName = cmbField6.SelectedItem.Text.Trim
                    strField = cmbField6.ID
                    strComboTable = "_SelectItem4"
                    Session("CurrentCombo") = 4
                    If CType(Session("ds_Filters"), DataSet) IsNot Nothing Then
                        If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4") IsNot Nothing Then
                            fp_MakeGridColumns(CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4"))
                            gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4")
                            gridSI.DataBind()
                            Exit Sub
                        End If
                    End If
                Case "5"
                    strNextCombo = "7"
                    strComboFieldName = cmbField7.SelectedItem.Text.Trim
                    strField = cmbField7.ID
                    strComboTable = "_SelectItem5"
                    Session("CurrentCombo") = 5
                    If CType(Session("ds_Filters"), DataSet) IsNot Nothing Then
                        If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem5") IsNot Nothing Then
                            fp_MakeGridColumns(CType(Session("ds_Filters"), DataSet).Tables("_SelectItem5"))
                            gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem5")
                            gridSI.DataBind()
                            Exit Sub
                        End If
                    End If
                Case "6"
                    strNextCombo = "8"
                    strComboFieldName = cmbField8.SelectedItem.Text.Trim
                    strField = cmbField8.ID
                    strComboTable = "_SelectItem6"
                    Session("CurrentCombo") = 6
                    If CType(Session("ds_Filters"), DataSet) IsNot Nothing Then
                        If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem6") IsNot Nothing Then
                            fp_MakeGridColumns(CType(Session("ds_Filters"), DataSet).Tables("_SelectItem6"))
                            gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem6")
                            gridSI.DataBind()
                            Exit Sub
                        End If
                    End If
            End Select

            Try
                ' A blank field name exits with the panel already set to display but with no data
                ' bound.
                If strComboFieldName = "" Then Exit Sub
                ' Elements 2 and 3 come back as text and convert implicitly to Boolean. Text that
                ' does not convert throws, and the Catch below then hides the grid and tells the user.
                arrSQLParts = fp_SetSQL(strComboFieldName, strNextCombo)
                ' fp_SetSQL returns the combo's SQL in element 0, a table name in element 1, and
                ' two flags in elements 2 and 3.
                strComboExTable = arrSQLParts(0) 'Combo SQL
                strDataTableName = arrSQLParts(1) 'DataTable Name
                blnClearLowerCombos = arrSQLParts(2)
                blnLabelLookup = arrSQLParts(3)

                ' Finds the From/To pair on the same filter row as the chosen combo. Rows 3 to 6
                ' use cmbFrom/cmbTo controls, while rows 7 and 8 use TxtFrom5/TxtTo5 and
                ' TxtFrom6/TxtTo6.
                Select Case strField.ToUpper
                    Case "CMBFIELD3"
                        txtFrom = cmbFrom3
                        txtTo = cmbTo3
                    Case "CMBFIELD4"
                        txtFrom = cmbFrom4
                        txtTo = cmbTo4
                    Case "CMBFIELD5"
                        txtFrom = cmbFrom5
                        txtTo = cmbTo5
                    Case "CMBFIELD6"
                        txtFrom = cmbFrom6
                        txtTo = cmbTo6
                    Case "CMBFIELD7"
                        txtFrom = TxtFrom5
                        txtTo = TxtTo5
                    Case "CMBFIELD8"
                        txtFrom = TxtFrom6
                        txtTo = TxtTo6
                End Select
                ' Picking discrete items turns off the From/To range boxes for the row.
                txtFrom.Enabled = False
                txtTo.Enabled = False
                Dim strComboFieldNameOnlyOnce As String = "NA"
                Dim strComboFieldNameOnlyOncedt As String = gf_GetReportFieldName(cmbField3.Text.Trim, strComboFieldNameOnlyOnce)
                'Prepare table for grid
                dt = gf_GetDataTable_NoDataSet(strComboExTable, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                ' The table takes the button's cache name so that the cache check above, paging
                ' and fp_FinalizeSelection can all find it.
                dt.TableName = strComboTable
                If CType(Session("ds_Filters"), DataSet) Is Nothing Then
                    Session("ds_Filters") = New DataSet
                End If
                ' This Add cannot hit a duplicate name. The query path is reached only when the
                ' named table is absent, or when a new DataSet was just created.
                CType(Session("ds_Filters"), DataSet).Tables.Add(dt)

                ' Builds the same columns as fp_MakeGridColumns. The Sel column gets no bound
                ' column here.
                For i = 0 To dt.Columns.Count - 1
                    If dt.Columns(i).Caption <> "Sel" Then
                        Dim col As New WebControls.BoundColumn
                        col.HeaderText = dt.Columns(i).Caption
                        col.DataField = dt.Columns(i).ColumnName
                        If dt.Columns(i).ColumnName = "ComboOrder" Or dt.Columns(i).ColumnName = "CustomValues" Or dt.Columns(i).ColumnName = "IsNumericValue" Then
                            col.Visible = False
                        Else
                            col.Visible = True
                        End If
                        gridSI.Columns.Add(col)
                    End If
                Next

                gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables(strComboTable)
                gridSI.DataBind()
                ' Hides gridSI.Columns(2), which is the third column counted across the grid's
                ' whole column collection. This index is not the same as the third column of dt.
                If blnClearLowerCombos = True Then gridSI.Columns(2).Visible = False
            Catch
                ' Any failure while loading puts the panel back to hidden and clears CurrentCombo.
                ' The next click is then treated as a fresh open.
                pnlgrid.Style.Add("display", "none")
                Session("CurrentCombo") = Nothing
                Alert.Show("The items could not be loaded.", "alert")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns a vertical offset for a button pair that grows with each expanded filter section
    ''' above it. With dateFilters=1, otherFilters=0 and morefilters=1, buttons 1 and 2 give 215,
    ''' buttons 3 and 4 give 215+15=230, and buttons 5 and 6 give 230+110=340.
    ''' </summary>
    Protected Function ff_GetTop(ByVal pControlName As String) As Integer
        Dim pTop As Integer
        ' The hidden fields' values are compared with 1 after implicit conversion. Any value other
        ' than 1 counts as a collapsed section.
        pTop = IIf(dateFilters.Value = 1, 215, 130)
        If pControlName = "btnSelectItems1" Or pControlName = "btnSelectItems2" Then
            Return pTop
        End If
        pTop = pTop + IIf(otherFilters.Value = 1, 100, 15)
        If pControlName = "btnSelectItems3" Or pControlName = "btnSelectItems4" Then
            Return pTop
        End If
        pTop = pTop + IIf(morefilters.Value = 1, 110, 25)
        If pControlName = "btnSelectItems5" Or pControlName = "btnSelectItems6" Then
            Return pTop
        End If
        ' Any other control name gives 0.
        Return 0
    End Function

    ''' <summary>
    ''' Takes the closing button's ID and saves the visible grid page's ticks into that button's
    ''' cached table. It then summarises the selection in the matching txtDiscrete box and chk box.
    ''' </summary>
    Sub fp_FinalizeSelection(ByVal Sender As String)
        Dim i As Integer
        Dim intChecked As Boolean

        Select Case Sender
            Case "btnSelectItems1"
                If Session("ds_Filters") IsNot Nothing Then
                    ' Grid item i is written to the table row at the current page's offset plus
                    ' i, so the grid rows must match the table's order. The tick box is control 1
                    ' of the first cell.
                    For i = 0 To gridSI.Items.Count - 1
                        intChecked = CType(gridSI.Items.Item(i).Cells(0).Controls(1), System.Web.UI.WebControls.CheckBox).Checked
                        ' A failed row write, for example when the table is missing or the offset
                        ' runs past the last row, is ignored, and the loop moves on.
                        Try
                            ' With CurrentPageIndex 2 and PageSize 10, grid item 3 updates table
                            ' row 23. Rows on other pages keep whatever Sel value they already
                            ' had.
                            CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1").Rows(gridSI.CurrentPageIndex * gridSI.PageSize + i)("Sel") = intChecked
                        Catch ex As Exception
                        End Try
                    Next
                    ' The table is checked again here because the loop above hides failures,
                    ' including a missing table.
                    If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1") IsNot Nothing Then
                        Dim dr As DataRow()
                        ' Counts every ticked row across all pages, not just the page shown.
                        dr = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1").Select("Sel <> 0")
                        If dr.Length > 0 Then
                            txtDiscrete1.Text = dr.Length & " Items Selected"
                            ' Ticking the row's check box marks this filter row as in use.
                            chk3.Checked = True
                        Else
                            txtDiscrete1.Text = "Select Items"
                            ' With nothing ticked, the table is dropped from the cache. The next
                            ' open of this button therefore runs a fresh query instead of
                            ' rebinding stale data.
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem1")
                        End If
                    End If
                End If
            ' Buttons 2 to 6 repeat case 1 against their own table. Button n writes txtDiscrete n
            ' and ticks chk(n+2).
            Case "btnSelectItems2"
                If Session("ds_Filters") IsNot Nothing Then
                    For i = 0 To gridSI.Items.Count - 1
                        intChecked = CType(gridSI.Items.Item(i).Cells(0).Controls(1), System.Web.UI.WebControls.CheckBox).Checked
                        Try
                            CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2").Rows(gridSI.CurrentPageIndex * gridSI.PageSize + i)("Sel") = intChecked
                        Catch ex As Exception
                        End Try
                    Next
                    If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2") IsNot Nothing Then
                        Dim dr As DataRow()
                        dr = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2").Select("Sel <> 0")
                        If dr.Length > 0 Then
                            txtDiscrete2.Text = dr.Length & " Items Selected"
                            chk4.Checked = True
                        Else
                            txtDiscrete2.Text = "Select Items"
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem2")
                        End If
                    End If
                End If
            Case "btnSelectItems3"
                If Session("ds_Filters") IsNot Nothing Then
                    For i = 0 To gridSI.Items.Count - 1
                        intChecked = CType(gridSI.Items.Item(i).Cells(0).Controls(1), System.Web.UI.WebControls.CheckBox).Checked
                        Try
                            CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3").Rows(gridSI.CurrentPageIndex * gridSI.PageSize + i)("Sel") = intChecked
                        Catch ex As Exception
                        End Try
                    Next
                    If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3") IsNot Nothing Then
                        Dim dr As DataRow()
                        dr = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3").Select("Sel <> 0")
                        If dr.Length > 0 Then
                            txtDiscrete3.Text = dr.Length & " Items Selected"
                            chk5.Checked = True
                        Else
                            txtDiscrete3.Text = "Select Items"
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem3")
                        End If
                    End If
                End If
            Case "btnSelectItems4"
                If Session("ds_Filters") IsNot Nothing Then
                    For i = 0 To gridSI.Items.Count - 1
                        intChecked = CType(gridSI.Items.Item(i).Cells(0).Controls(1), System.Web.UI.WebControls.CheckBox).Checked
                        Try
                            CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4").Rows(gridSI.CurrentPageIndex * gridSI.PageSize + i)("Sel") = intChecked
                        Catch ex As Exception
                        End Try
                    Next
                    If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4") IsNot Nothing Then
                        Dim dr As DataRow()
                        dr = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4").Select("Sel <> 0")
                        If dr.Length > 0 Then
                            txtDiscrete4.Text = dr.Length & " Items Selected"
                            chk6.Checked = True
                        Else
                            txtDiscrete4.Text = "Select Items"
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem4")
                        End If
                    End If
                End If
            Case "btnSelectItems5"
                If Session("ds_Filters") IsNot Nothing Then
                    For i = 0 To gridSI.Items.Count - 1
                        intChecked = CType(gridSI.Items.Item(i).Cells(0).Controls(1), System.Web.UI.WebControls.CheckBox).Checked
                        Try
                            CType(Session("ds_Filters"), DataSet).Tables("_SelectItem5").Rows(gridSI.CurrentPageIndex * gridSI.PageSize + i)("Sel") = intChecked
                        Catch ex As Exception
                        End Try
                    Next
                    If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem5") IsNot Nothing Then
                        Dim dr As DataRow()
                        dr = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem5").Select("Sel <> 0")
                        If dr.Length > 0 Then
                            txtDiscrete5.Text = dr.Length & " Items Selected"
                            chk7.Checked = True
                        Else
                            txtDiscrete5.Text = "Select Items"
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem5")
                        End If
                    End If
                End If
            Case "btnSelectItems6"
                If Session("ds_Filters") IsNot Nothing Then
                    For i = 0 To gridSI.Items.Count - 1
                        intChecked = CType(gridSI.Items.Item(i).Cells(0).Controls(1), System.Web.UI.WebControls.CheckBox).Checked
                        Try
                            CType(Session("ds_Filters"), DataSet).Tables("_SelectItem6").Rows(gridSI.CurrentPageIndex * gridSI.PageSize + i)("Sel") = intChecked
                        Catch ex As Exception
                        End Try
                    Next
                    If CType(Session("ds_Filters"), DataSet).Tables("_SelectItem6") IsNot Nothing Then
                        Dim dr As DataRow()
                        dr = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem6").Select("Sel <> 0")
                        If dr.Length > 0 Then
                            txtDiscrete6.Text = dr.Length & " Items Selected"
                            chk8.Checked = True
                        Else
                            txtDiscrete6.Text = "Select Items"
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem6")
                        End If
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Appends one BoundColumn to gridSI for each table column whose caption is not "Sel". It does
    ''' not clear columns already there, and it is shared by paging and the cached-open path.
    ''' </summary>
    Sub fp_MakeGridColumns(ByVal dt As DataTable)
        For i = 0 To dt.Columns.Count - 1
            ' The check is on the caption, not the column name, so a column whose caption reads
            ' "Sel" is left out whatever its name.
            If dt.Columns(i).Caption <> "Sel" Then
                Dim col As New WebControls.BoundColumn
                col.HeaderText = dt.Columns(i).Caption
                col.DataField = dt.Columns(i).ColumnName
                ' These three helper columns are bound but hidden. Their values stay in the bound
                ' rows without being shown.
                If dt.Columns(i).ColumnName = "ComboOrder" Or dt.Columns(i).ColumnName = "CustomValues" Or dt.Columns(i).ColumnName = "IsNumericValue" Then
                    col.Visible = False
                Else
                    col.Visible = True
                End If
                gridSI.Columns.Add(col)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Forwards button 2's click, like every select-items handler, to fp_ShowFilterGrid.
    ''' </summary>
    Protected Sub btnSelectItems2_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSelectItems2.Click
        fp_ShowFilterGrid(sender)
    End Sub

    Protected Sub btnSelectItems3_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSelectItems3.Click
        fp_ShowFilterGrid(sender)
    End Sub

    Protected Sub btnSelectItems4_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSelectItems4.Click
        fp_ShowFilterGrid(sender)
    End Sub

    ''' <summary>
    ''' Switches filter row 1 between discrete items and a From/To range. Checking OptDiscrete1
    ''' disables the range boxes and enables the discrete summary box and its select button, while
    ''' unchecking does the reverse.
    ''' </summary>
    Protected Sub OptDiscrete1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptDiscrete1.CheckedChanged
        TxtFrom1.Enabled = Not OptDiscrete1.Checked
        TxtTo1.Enabled = Not OptDiscrete1.Checked
        ' The two list images are disabled whichever option is checked.
        ImgListFrom1.Enabled = False
        ImgListTo1.Enabled = False
        ' OptRange1 is set to the opposite of OptDiscrete1, so exactly one of the two is checked
        ' after this handler runs.
        OptRange1.Checked = Not OptDiscrete1.Checked
        txtDiscrete1.Enabled = OptDiscrete1.Checked
        btnSelectItems1.Enabled = OptDiscrete1.Checked
    End Sub

End Class
