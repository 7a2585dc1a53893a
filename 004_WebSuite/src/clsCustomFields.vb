' Adds a drop-down list, an image button and a calendar image next to each custom "Other" textbox
' on a web form, then shows or removes them depending on each field's UI type. CreateCustomList
' must run first: it creates the helper controls at positions taken from each textbox's inline
' style, and clears the cached label arrays in session. RenderCustomFields then reads the UI
' types, field types and sizes from the CustomLabel table and keeps them in session. For each
' textbox it shows the calendar image, a drop-down list filled from data, or the plain textbox.
' ValidateOtherFieldsForTypes later checks the entered text against the field types stored in
' session. Index i in every array stands for the column Other(i+1).
#Region "Imports"
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.Security
#End Region   'Imports 


''' <summary>
''' Builds no controls itself: the caller sets CustomTextBoxes, CustomModuleID and IsPagePostBack
''' before calling the methods, and the shared OleDb connection comes from the session key
''' "cnGlobal".
''' </summary>
Public Class clsCustomFields
    ''' <summary>
    ''' Replaced in DDLISTCUSTOM by the session copy, so within a request it holds the CustomLabel
    ''' rows (cFieldName, ListID) for the current module.
    ''' </summary>
    Private _dtCustomLabel As DataTable = Nothing
    Private _dtCustomListDetail As DataTable = Nothing
    ''' <summary>
    ''' Matched against fixed names in the DDLISTAUTO case and used as cTableName in CustomLabel
    ''' queries.
    ''' </summary>
    Private _CustomModuleID As String = ""
    ''' <summary>
    ''' Every method loops over this array and uses its positions as the index into all the other
    ''' arrays, so it must be set before any call.
    ''' </summary>
    Private _arrCustomTextBoxes As TextBox()
    Private _arrCustomUITypes As String()
    Private _arrCustomFieldTypes As String()
    Private _arrCustomFieldSize As String()
    Private _bIsPagePostBack As Boolean
    ''' <summary>
    ''' Field initializers run in declaration order, so this value is already set when the three
    ''' public arrays below are sized.
    ''' </summary>
    Private _MaxCustomFields As Integer = mdlGProc.gi_CustomCount

    ''' <summary>
    ''' VB array bounds are inclusive, so each array has _MaxCustomFields + 1 slots. The textbox
    ''' array must not be longer than that, or CreateCustomList indexes past the end.
    ''' </summary>
    Public _ctrlCustomDDL(_MaxCustomFields) As DropDownList
    Public _ctrlImageButton(_MaxCustomFields) As System.Web.UI.WebControls.ImageButton
    Public _ctrlCustomImage(_MaxCustomFields) As System.Web.UI.WebControls.Image

    Public Property CustomTextBoxes() As TextBox()
        Get
            Return _arrCustomTextBoxes
        End Get
        Set(ByVal Value As TextBox())
            _arrCustomTextBoxes = Value
        End Set
    End Property

    Public Property CustomUITypes() As String()
        Get
            Return _arrCustomUITypes
        End Get
        Set(ByVal Value As String())
            _arrCustomUITypes = Value
        End Set
    End Property

    Public Property CustomModuleID() As String
        Get
            Return _CustomModuleID
        End Get
        Set(ByVal Value As String)
            _CustomModuleID = Value
        End Set
    End Property

    Public Property IsPagePostBack() As Boolean
        Get
            Return _bIsPagePostBack
        End Get
        Set(ByVal Value As Boolean)
            _bIsPagePostBack = Value
        End Set
    End Property

    ''' <summary>
    ''' Every textbox must have inline "top" and "left" styles that parse as integers once "px" is
    ''' removed, and a width given either in style or through Width. Otherwise Integer.Parse throws
    ''' before any control for that textbox is added.
    ''' </summary>
    Public Sub CreateCustomList()
        Dim i As Integer
        Dim arrIndex As Integer
        Dim lnLeft As Integer
        Dim lnWidth As Integer
        Dim strLeft As String
        'Adding Combo Box and table on the UI according to the UITypes...
        For i = 0 To _arrCustomTextBoxes.Length - 1

            _ctrlCustomDDL(i) = New DropDownList
            _ctrlCustomDDL(i).ID = "ddlDynamic" & i
            _ctrlCustomDDL(i).EnableViewState = True
            ' Matches the DESCRIPTION alias of the DDLISTAUTO query and the description column of
            ' CustomddListDetail, so both bindings fill the item values from that column.
            _ctrlCustomDDL(i).DataValueField = "description"
            ' Set the position of the Combo box
            arrIndex = Integer.Parse(_arrCustomTextBoxes(i).Style.Item("top").ToString().Replace("px", ""))
            arrIndex = arrIndex
            _ctrlCustomDDL(i).Style.Add("position", "absolute")
            ' The list sits exactly over the textbox (same top, left and width), so client script
            ' can switch between the two in place.
            _ctrlCustomDDL(i).Style.Add("top", CStr(arrIndex) & "px")
            _ctrlCustomDDL(i).Style.Add("left", _arrCustomTextBoxes(i).Style("left"))
            _ctrlCustomDDL(i).Style.Add("width", IIf(IsNothing(_arrCustomTextBoxes(i).Style("width")), _arrCustomTextBoxes(i).Width.ToString(), _arrCustomTextBoxes(i).Style("width")))
            ' Placeholder item. A later DataBind clears it, which is why RenderCustomFields
            ' appends it again after binding.
            _ctrlCustomDDL(i).Items.Insert(_ctrlCustomDDL(i).Items.Count, "Add New Item")
            _arrCustomTextBoxes(i).Parent.Controls.Add(_ctrlCustomDDL(i))

            ' Insert the Image Button to the right of textbox
            _ctrlImageButton(i) = New System.Web.UI.WebControls.ImageButton
            _ctrlImageButton(i).ID = "LnkBtn" & i
            _ctrlImageButton(i).ImageUrl = "~/Imagescss/icons_Small/overlays.png"
            _ctrlImageButton(i).ToolTip = "Select item from the List"
            _ctrlImageButton(i).Style.Add("position", "absolute")
            _ctrlImageButton(i).Style.Add("top", CStr(arrIndex) & "px")
            ' Example: a textbox at left 100px with width 150px puts the button at 100 + 150 + 5 =
            ' 255px, just right of the textbox.
            lnWidth = Integer.Parse(IIf(IsNothing(_arrCustomTextBoxes(i).Style("width")), _arrCustomTextBoxes(i).Width.ToString, _arrCustomTextBoxes(i).Style("width")).Replace("px", ""))
            lnLeft = Integer.Parse(_arrCustomTextBoxes(i).Style.Item("left").ToString().Replace("px", ""))
            ' The button and the calendar image share this left value and the same top.
            ' RenderCustomFields hides at least one of them for every UI type, so they never show
            ' together.
            strLeft = CStr(lnWidth + lnLeft + 5)
            _ctrlImageButton(i).Style.Add("left", strLeft & "px")
            _ctrlImageButton(i).Style.Add("visibility", "visible")
            _arrCustomTextBoxes(i).Parent.Controls.Add(_ctrlImageButton(i))

            'Add the calendar image
            _ctrlCustomImage(i) = New System.Web.UI.WebControls.Image
            _ctrlCustomImage(i).ID = "imgCustom1" & i
            _ctrlCustomImage(i).ImageUrl = "../images/Buttons/calendar24x24.gif"

            strLeft = strLeft
            _ctrlCustomImage(i).Style.Add("position", "absolute")
            _ctrlCustomImage(i).Style.Add("top", CStr(arrIndex) & "px")
            _ctrlCustomImage(i).Style.Add("left", strLeft & "px")
            _ctrlCustomImage(i).Style.Add("visibility", "visible")
            _arrCustomTextBoxes(i).Parent.Controls.Add(_ctrlCustomImage(i))

            ' Provisional only: RenderCustomFields overwrites MaxLength with the stored field size
            ' or 50.
            _arrCustomTextBoxes(i).MaxLength = 10

            ' Attach the javascript function for the combobox to set the UI
            _ctrlCustomDDL(i).Attributes.Add("onchange", "javascript:JSfunc_HandleCustomComboAttributes('" & _arrCustomTextBoxes(i).ClientID & "','" & _ctrlCustomDDL(i).ClientID & "','" & _ctrlImageButton(i).ClientID & "');")

            ' Attach the javascript function for the imagebutton to show the combobox
            _ctrlImageButton(i).Attributes.Add("onclick", "javascript:JSfunc_HandleCustomComboImageAttributes('" & _arrCustomTextBoxes(i).ClientID & "','" & _ctrlCustomDDL(i).ClientID & "','" & _ctrlImageButton(i).ClientID & "'); return false;")

        Next i

        'session variables need be null'ed so as to be refreshed with any changes on customlabel fields
        'selected by the user on the customization page
        HttpContext.Current.Session("_arrCustomUITypes") = Nothing
        ' RenderCustomFields reloads from the database when the UI-types key is Nothing, so
        ' calling this method first forces a fresh read even on postback.
        HttpContext.Current.Session("_arrCustomFieldTypes") = Nothing
        HttpContext.Current.Session("_arrCustomFieldSize") = Nothing
    End Sub

    ''' <summary>
    ''' pTableType matters only for the Budget and Estimate modules: empty selects BudgetActivity,
    ''' and any other value selects BudgetExpense. Needs the helper controls from CreateCustomList,
    ''' because each branch either uses them or disposes them and sets them to Nothing. It cannot be
    ''' run twice for the same page without recreating them.
    ''' </summary>
    Public Sub RenderCustomFields(Optional ByVal pTableType As String = "")
        Dim i As Integer
        Dim dtCustomData As DataTable
        Dim dvFilter As DataView
        Dim sSQL As String = ""
        Dim sListID As String

        'Initialize DataTables
        dtCustomData = Nothing
        dvFilter = Nothing

        'Get Custom Label UI and Field types
        If Not _bIsPagePostBack Or IsNothing(HttpContext.Current.Session("_arrCustomUITypes")) Then
            GetCustomLabelUIAndFieldTypes()
        Else
            'Get CustomlabelUITypes
            _arrCustomUITypes = HttpContext.Current.Session("_arrCustomUITypes")
        End If
        ' Read from session on both paths; after a reload this is the array that
        ' GetCustomLabelUIAndFieldTypes just stored.
        _arrCustomFieldSize = HttpContext.Current.Session("_arrCustomFieldSize")

        Dim arrCustomTextBoxes() As TextBox = Me._arrCustomTextBoxes
        Dim arrCustomUITypes() As String = Me._arrCustomUITypes
        Dim CustomModuleID As String = Me._CustomModuleID
        Dim bIsPagePostBack As Boolean = Me._bIsPagePostBack

        _dtCustomLabel = New DataTable
        _dtCustomListDetail = New DataTable           'added 2/16/2013

        'Loop thru the custom textboxes and assign the values based on their UI types
        For i = 0 To arrCustomTextBoxes.Length - 1
            ' Textboxes with an empty ID are skipped entirely, so their helper controls stay as
            ' CreateCustomList left them.
            If Not arrCustomTextBoxes(i).ID = "" Then
                arrCustomTextBoxes(i).Attributes.Add("onKeyDown", "javascript:return true;")

                ' An empty or missing size falls back to 50; otherwise the stored text is
                ' converted to an Integer, and a non-numeric size would throw here.
                If Not _arrCustomFieldSize(i) Is Nothing AndAlso Not _arrCustomFieldSize(i) = "" Then
                    arrCustomTextBoxes(i).MaxLength = _arrCustomFieldSize(i)
                Else
                    arrCustomTextBoxes(i).MaxLength = "50"
                End If

                ' Concat turns a Nothing entry, such as an OtherN with no CustomLabel row, into
                ' "", which falls into the plain textbox case.
                Select Case String.Concat(arrCustomUITypes(i), "").ToUpper()
                    Case "TEXTBOX", ""
                        ' A plain textbox needs none of the three helpers, so all three are
                        ' hidden, disposed and released.
                        _ctrlCustomDDL(i).Visible = False
                        _ctrlImageButton(i).Visible = False
                        _ctrlCustomImage(i).Visible = False
                        _ctrlCustomDDL(i).Dispose()
                        _ctrlImageButton(i).Dispose()
                        _ctrlCustomImage(i).Dispose()
                        _ctrlCustomDDL(i) = Nothing
                        _ctrlImageButton(i) = Nothing
                        _ctrlCustomImage(i) = Nothing

                        arrCustomTextBoxes(i).Style.Add("visibility", "visible")


                    Case "DATE", "DDDATE"
                        _ctrlCustomDDL(i).Visible = False
                        _ctrlImageButton(i).Visible = False
                        ' Only the calendar image is kept, and it is hidden again when the textbox
                        ' itself is hidden.
                        _ctrlCustomImage(i).Visible = True
                        If arrCustomTextBoxes(i).Visible = False Then
                            _ctrlCustomImage(i).Visible = False
                        End If

                        _ctrlCustomDDL(i).Dispose()
                        _ctrlImageButton(i).Dispose()

                        _ctrlCustomDDL(i) = Nothing
                        _ctrlImageButton(i) = Nothing

                        arrCustomTextBoxes(i).Style.Add("visibility", "visible")

                        ' The picker is attached on focus. The image's onclick below only focuses
                        ' the textbox, which then opens the same picker.
                        arrCustomTextBoxes(i).Attributes.Add("onfocus", "javascript:gf_AttachJQueryCalendar('#" & arrCustomTextBoxes(i).ClientID & "');")
                        arrCustomTextBoxes(i).ToolTip = "click to pick the calendar"
                        _ctrlCustomImage(i).Attributes.Add("onclick", "javascript:document.getElementById('" & arrCustomTextBoxes(i).ClientID & "').focus();")

                    Case "DDLISTAUTO"

                        Dim strTable As String = Nothing
                        Dim strListColumn As String = Nothing
                        Dim strFilter As String = ""

                        ' CustomModuleID must be one of these names; any other value leaves
                        ' strListColumn and strTable as Nothing, so the query below has no column
                        ' or table. Example: i = 2 with "Project" reads column ProjectOther3 from
                        ' table Project.
                        Select Case CustomModuleID
                            Case "Activity Code" : strListColumn = "Other" & i + 1 : strTable = "Activity"
                            Case "Expense Code" : strListColumn = "Other" & i + 1 : strTable = "Expense"
                            Case "Project" : strListColumn = "ProjectOther" & i + 1 : strTable = "Project"
                            Case "Client" : strListColumn = "ClientOther" & i + 1 : strTable = "Client"
                            Case "Client Contact" : strListColumn = "Other" & i + 1 : strTable = "ClientContact"
                            ' Employees and vendors share the Employee table and differ only by
                            ' IsSub: 0 for employees, -1 for vendors.
                            Case "Employee" : strListColumn = "EmpOther" & i + 1 : strTable = "Employee" : strFilter = " AND IsSub = 0 "
                            Case "Vendor" : strListColumn = "EmpOther" & i + 1 : strTable = "Employee" : strFilter = " AND IsSub = -1 "
                            Case "Company" : strListColumn = "Other" & i + 1 : strTable = "Company"
                            Case "Budget" : strListColumn = "Other" & i + 1 : If pTableType = "" Then : strTable = "BudgetActivity" : Else : strTable = "BudgetExpense" : End If
                            Case "Estimate" : strListColumn = "Other" & i + 1 : If pTableType = "" Then : strTable = "BudgetActivity" : Else : strTable = "BudgetExpense" : End If
                            Case "Time Entry" : strListColumn = "Other" & i + 1 : strTable = "TimeEntry"
                            Case "Expense Log" : strListColumn = "Other" & i + 1 : strTable = "ExpenseLog"
                        End Select

                        'Add the "Other" Custom fields to the Table
                        sSQL = String.Concat("SELECT DISTINCT ", strListColumn) : sSQL = String.Concat(sSQL, " AS DESCRIPTION FROM ", strTable, " WHERE ", strListColumn, " IS NOT NULL AND ", strListColumn, "<>''", strFilter)
                        sSQL = String.Concat(sSQL, " ORDER BY ", strListColumn)

                        'Bind the combo box with the custom List
                        dtCustomData = mdlGProc.gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)
                        _ctrlCustomDDL(i).DataSource = dtCustomData
                        ' DataBind replaces the existing items, including the placeholder from
                        ' CreateCustomList, so "Add New Item" is appended again at the end.
                        _ctrlCustomDDL(i).DataBind()
                        _ctrlCustomDDL(i).Items.Insert(_ctrlCustomDDL(i).Items.Count, "Add New Item")

                        'destroy dtCustomData
                        dtCustomData.Dispose() : dtCustomData = Nothing

                        _ctrlCustomDDL(i).Style.Add("visibility", "hidden")
                        ' A count of 1 means the query returned no rows and only "Add New Item" is
                        ' present. In that case the button that opens the list is hidden.
                        _ctrlImageButton(i).Visible = IIf(_ctrlCustomDDL(i).Items.Count = 1, False, True)
                        _ctrlCustomImage(i).Visible = False
                        If arrCustomTextBoxes(i).Visible = False Then
                            _ctrlImageButton(i).Visible = False
                        End If

                        arrCustomTextBoxes(i).Style.Add("visibility", "visible")
                        ' The list is hidden by CSS rather than Visible, so it is still rendered
                        ' and client script can show it. It shares the textbox's tab position.
                        _ctrlCustomDDL(i).TabIndex = arrCustomTextBoxes(i).TabIndex

                    Case "DDLISTCUSTOM"
                        ' Both tables are loaded once and cached in session; later postbacks reuse
                        ' the cache until it is missing.
                        If Not bIsPagePostBack Or IsNothing(HttpContext.Current.Session("dtCustomLabel")) Then
                            'Get the Customlabel table for the current module
                            sSQL = "SELECT cFieldName,ListID FROM Customlabel WHERE cTableName='" & Replace(CustomModuleID, "'", "''") & "' ORDER BY cFieldName"
                            _dtCustomLabel = mdlGProc.gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)

                            sSQL = "SELECT ListID,description FROM CustomddListDetail"
                            _dtCustomListDetail = mdlGProc.gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)

                            'Store DataTable in a session variable
                            HttpContext.Current.Session("dtCustomLabel") = _dtCustomLabel
                            ' The key is spelled "dtCusttomListDet" here and on the read below;
                            ' both spellings must stay identical.
                            HttpContext.Current.Session("dtCusttomListDet") = _dtCustomListDetail
                        End If

                        _dtCustomLabel = HttpContext.Current.Session("dtCustomLabel")
                        _dtCustomListDetail = HttpContext.Current.Session("dtCusttomListDet")

                        'Bind the dropdown
                        sListID = _dtCustomLabel.Select("cFieldName='Other" & CStr(i + 1) & "'")(0).Item(1).ToString()
                        dvFilter = _dtCustomListDetail.DefaultView
                        ' RowFilter is set on the DefaultView of the table held in session, and
                        ' ToTable copies only the matching rows into a new table for binding.
                        dvFilter.RowFilter = "ListID='" & sListID & "'"
                        dtCustomData = dvFilter.ToTable()
                        _ctrlCustomDDL(i).DataSource = dtCustomData
                        _ctrlCustomDDL(i).DataBind()
                        _ctrlCustomDDL(i).Visible = True

                        ' A blank first entry lets the user choose no value.
                        _ctrlCustomDDL(i).Items.Insert(0, "")
                        _ctrlImageButton(i).Visible = True
                        _ctrlImageButton(i).ImageUrl = "~/Imagescss/icons/edit.gif"
                        _ctrlImageButton(i).ToolTip = "Select item from the Custom List"

                        _ctrlCustomDDL(i).Style.Add("visibility", "hidden")
                        ' Keeps "Add New Item" out of custom lists, so the user can pick only
                        ' blank or a stored item.
                        _ctrlCustomDDL(i).Items.Remove("Add New Item") 'Remove the AddNewItem from the combo
                        _ctrlCustomImage(i).Visible = False

                        If arrCustomTextBoxes(i).Visible = False Then
                            _ctrlImageButton(i).Visible = False
                        End If

                        arrCustomTextBoxes(i).Style.Add("visibility", "visible")

                        ' Any typed key empties the textbox, so its value can only come from the
                        ' list through client script.
                        arrCustomTextBoxes(i).Attributes.Add("onKeyUp", "javascript:document.getElementById('" & arrCustomTextBoxes(i).ClientID & "').value='';")
                        _ctrlCustomDDL(i).TabIndex = arrCustomTextBoxes(i).TabIndex

                End Select
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Reads UI type, field type and size for Other1 to Other7 into arrays the length of the
    ''' textbox list, then stores them in session. Index 0 holds Other1. An OtherN row beyond the
    ''' textbox count raises an exception inside the Try. The Catch rethrows it to the caller, and
    ''' the fields and session keep their previous values.
    ''' </summary>
    Private Sub GetCustomLabelUIAndFieldTypes()
        'Fetch the UI types from the customlabel table
        Dim cmd As OleDbCommand = Nothing
        ' All three arrays have one slot per textbox, so an OtherN beyond that count fails on its
        ' index.
        Dim dr As OleDbDataReader = Nothing
        Dim arrUITypes(_arrCustomTextBoxes.Length - 1) As String
        Dim arrFieldTypes(_arrCustomTextBoxes.Length - 1) As String
        Dim arrFieldSize(_arrCustomTextBoxes.Length - 1) As String
        Dim sSQL As String = String.Empty

        sSQL = "SELECT cFieldName,cFieldType,UIType, FieldSize FROM CustomLabel WHERE cTableName = ?"

        ' Opens the shared session connection if needed; this method does not close it, and the
        ' reader is closed in Finally.
        If CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).State <> ConnectionState.Open Then
            CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).Open()
        End If

        cmd = New OleDbCommand(sSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
        ' OleDb binds "?" parameters by position, so the name is unused. A Nothing module ID is
        ' sent as "".
        cmd.Parameters.AddWithValue("@cTableName", If(_CustomModuleID, ""))

        Try
            'making sure the code queries the labels in order Other1, Other2... from 1-7
            dr = cmd.ExecuteReader()
            While (dr.Read())
                ' Field names are matched without regard to case. Rows for other names are
                ' ignored, and a repeated OtherN keeps the values of the last row read.
                Select Case CStr(dr("cFieldName")).ToUpper
                    Case "OTHER1"
                        ' Appending "" turns a DBNull column into an empty string.
                        arrUITypes(0) = dr("UIType") & ""
                        arrFieldTypes(0) = dr("cFieldType") & ""
                        arrFieldSize(0) = dr("FieldSize") & ""
                    Case "OTHER2"
                        arrUITypes(1) = dr("UIType") & ""
                        arrFieldTypes(1) = dr("cFieldType") & ""
                        arrFieldSize(1) = dr("FieldSize") & ""
                    Case "OTHER3"
                        arrUITypes(2) = dr("UIType") & ""
                        arrFieldTypes(2) = dr("cFieldType") & ""
                        arrFieldSize(2) = dr("FieldSize") & ""
                    Case "OTHER4"
                        arrUITypes(3) = dr("UIType") & ""
                        arrFieldTypes(3) = dr("cFieldType") & ""
                        arrFieldSize(3) = dr("FieldSize") & ""
                    Case "OTHER5"
                        arrUITypes(4) = dr("UIType") & ""
                        arrFieldTypes(4) = dr("cFieldType") & ""
                        arrFieldSize(4) = dr("FieldSize") & ""
                    Case "OTHER6"
                        arrUITypes(5) = dr("UIType") & ""
                        arrFieldTypes(5) = dr("cFieldType") & ""
                        arrFieldSize(5) = dr("FieldSize") & ""
                    Case "OTHER7"
                        arrUITypes(6) = dr("UIType") & ""
                        arrFieldTypes(6) = dr("cFieldType") & ""
                        arrFieldSize(6) = dr("FieldSize") & ""
                End Select
            End While
            ' The fields and session are assigned only after every row was read, so a failure
            ' partway through leaves the earlier values in place.
            _arrCustomUITypes = arrUITypes
            _arrCustomFieldTypes = arrFieldTypes
            _arrCustomFieldSize = arrFieldSize

            'save to Session var
            HttpContext.Current.Session("_arrCustomUITypes") = _arrCustomUITypes
            HttpContext.Current.Session("_arrCustomFieldTypes") = _arrCustomFieldTypes
            HttpContext.Current.Session("_arrCustomFieldSize") = _arrCustomFieldSize
        Catch ex As Exception
            Throw
        Finally
            ' Runs on success and on failure, so the reader is closed and the command disposed
            ' either way.
            If Not dr Is Nothing Then
                dr.Close()
                dr = Nothing
            End If
            cmd.Dispose() : cmd = Nothing
            sSQL = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns False at the first textbox whose text does not fit its field type, after queuing an
    ''' alert, clearing that textbox and focusing it. Depends on the field types that
    ''' RenderCustomFields stored in session during an earlier request.
    ''' </summary>
    Public Function ValidateOtherFieldsForTypes(ByVal pPage As System.Web.UI.Page) As Boolean
        Dim i As Integer
        Dim strUIType As String

        Try
            'Get Custom Label Field TYPES
            _arrCustomFieldTypes = HttpContext.Current.Session("_arrCustomFieldTypes")

            For i = 0 To _arrCustomTextBoxes.Length - 1
                ' Empty textboxes and fields without a type are not checked. Only NUMERIC, DATE
                ' and CURRENCY are tested; all other types pass.
                If _arrCustomTextBoxes(i).Text <> "" AndAlso Not IsNothing(_arrCustomFieldTypes(i)) Then
                    strUIType = _arrCustomFieldTypes(i).ToUpper()
                    Select Case strUIType
                        Case "NUMERIC"
                            If Not IsNumeric(_arrCustomTextBoxes(i).Text.Trim()) Then
                                ' The registration key is fixed, so at most one alert is written
                                ' per page request.
                                pPage.ClientScript.RegisterClientScriptBlock(GetType(clsCustomFields), "Alert Message", "<script language=Javascript> alert('Please enter a valid Numeric Value.'); </script>")
                                _arrCustomTextBoxes(i).Text = ""
                                _arrCustomTextBoxes(i).Focus()
                                Return (False)
                            End If

                        Case "DATE"
                            If Not IsDate(_arrCustomTextBoxes(i).Text.Trim()) Then
                                pPage.ClientScript.RegisterClientScriptBlock(GetType(clsCustomFields), "Alert Message", "<script language=Javascript> alert('Please enter a valid Date.'); </script>")
                                _arrCustomTextBoxes(i).Text = ""
                                _arrCustomTextBoxes(i).Focus()
                                Return (False)
                            End If

                        Case "CURRENCY"
                            Try
                                'convert to the currency of the web.config cultureinfo
                                _arrCustomTextBoxes(i).Text = Convert.ToString(Double.Parse(_arrCustomTextBoxes(i).Text.Trim(), System.Globalization.NumberStyles.Currency))
                                _arrCustomTextBoxes(i).Text = Format(_arrCustomTextBoxes(i).Text.Trim(), "Currency")
                            Catch ex As Exception
                                pPage.ClientScript.RegisterClientScriptBlock(GetType(clsCustomFields), "Alert Message", "<script language=Javascript> alert('Please enter a valid Currency Value. '); </script>")
                                _arrCustomTextBoxes(i).Text = ""
                                _arrCustomTextBoxes(i).Focus()
                                Return (False)
                            End Try

                    End Select
                End If
            Next i
            ' Reached only when every non-empty typed field passed its check; currency fields may
            ' have been rewritten in the process.
            Return (True)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
