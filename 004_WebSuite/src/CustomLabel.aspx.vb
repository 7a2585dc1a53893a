' Serves the page where a user picks a field in a tree of tables and fields, then saves or clears
' its caption, data type, mask, size, UI type and linked list as rows of the CustomLabel table.
' Page_Load first checks the session and permission flags. On first load it computes the user's
' rights, fills the combos and marks each tree node from the stored rows. A postback named
' fillCustomListCombo refills only the list combo. The update and delete handlers read the
' selected table and field from posted form fields and write through the session connection. They
' then refresh the matching session caption values and rebuild the tree and mask list.
Imports System.Data.oledb
Public Class CustomLabel
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each request first ends the response with a message if the session's stored ID no longer
    ''' matches the current session ID, or if MainSecurity_CL is False. Nothing below runs for such
    ''' requests.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then

            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()

        End If
        If Session("MainSecurity_CL") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' HiddenField1 is reset to 0 on every load. The add-list link sets it to 1 in the browser,
        ' and cmdHelp's focus script posts back fillCustomListCombo only while it is 1.
        HiddenField1.Value = 0

        ' The link forms of delete and update cancel the click when the matching image button is
        ' disabled, so they follow the enablement that fp_ImlementSecurities gives the buttons.
        ' Otherwise both defer to chkIsGlobal with 'reset' or 'update', as the buttons themselves
        ' do.
        lnkDelete.Attributes.Add("onclick", "javascript:if(document.getElementById('cmdDelete').disabled==true){ return false; } else{  return chkIsGlobal('reset');}")
        lnkUpdate.Attributes.Add("onclick", "javascript:if(document.getElementById('cmdUpdate').disabled==true){ return false; } else{return chkIsGlobal('update');}")
        cmdUpdate.Attributes.Add("onclick", "javascript:return chkIsGlobal('update')")
        cmdDelete.Attributes.Add("onclick", "javascript:return chkIsGlobal('reset')")

        ' Both the mask textbox and the mask combo run MaskItems on key-up. Clicking the combo
        ' runs FillMask.
        txtMask.Attributes.Add("onkeypress", "javascript:return GetItemsCL(event)")
        txtMask.Attributes.Add("onkeyup", "javascript:return MaskItems(event)")
        cmbMask.Attributes.Add("onkeyup", "javascript:return MaskItems(event)")
        cmbMask.Attributes.Add("onclick", "javascript:FillMask()")

        ' Order matters here: fp_getUserSecurityACtivity must store the rights in session before
        ' fp_ImlementSecurities reads them. fp_setControlAttributes then disables the edit
        ' controls before the combos are filled and the tree is marked.
        If Not IsPostBack() Then

            fp_getUserSecurityACtivity(Session("gs_UserID"))
            fp_ImlementSecurities()

            ' Builds the mask legend shown as the mask textbox tooltip. The characters it lists
            ' are the ones the predefined masks in fillPreDefinedMasks are made of.
            Dim s_Text As String = "Use these characters to create custom masks:"
            s_Text &= vbLf & " (  - Left Parenthesis."
            s_Text &= vbLf & " )  - Right Parenthesis."
            s_Text &= vbLf & "&&&  - Ampersand: For Alpha Numeric characters."
            s_Text &= vbLf & " ?  - Question Mark: For Alpha characters."
            s_Text &= vbLf & " 9  - Number Nine: For Numeric characters."
            s_Text &= vbLf & " -  - Hypen."
            s_Text &= vbLf & " :  - Colon."

            txtMask.ToolTip = s_Text

            fp_setControlAttributes()

            fillDataTypeCombo()
            fillUITypeCombo()
            fillCustomListCombo()
            fillPreDefinedMasks()
            getCustomLabelStatus()
            ' The tree's client click handler is attached only on the first load.
            trvCustomLabel.Attributes.Add("onclick", "javascript:return GetTreeVwNodeId(event)")

        ElseIf Request.Form(postEventSourceID).Equals("fillCustomListCombo") Then
            ' Reached on the postback raised by cmdHelp's focus script with target
            ' fillCustomListCombo, so a list added in the CustomList window appears in the combo.
            fillCustomListCombo()
        End If
        ' The tree gets focus on every request, postbacks included.
        trvCustomLabel.Focus()
    End Sub

    ''' <summary>
    ''' Wires the help, add-list and size scripts and starts the page with every edit control,
    ''' Update and Delete disabled and the message cleared. No server code in this class enables
    ''' them again.
    ''' </summary>
    Private Sub fp_setControlAttributes()
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/custom_labels.htm',false);return false;")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/custom_labels.htm',false)")
        ' Opens CustomList.aspx in a fixed-size window named CustomList and marks HiddenField1 so
        ' the next cmdHelp focus refreshes the list combo. Returning false stops the link from
        ' posting back.
        lnkAddNewList.Attributes.Add("onclick", "JavaScript:document.getElementById('HiddenField1').value=1;var Nwnd= window.open('CustomList.aspx','CustomList','status=0,top=100,left=250,toolbar=0,scrollbars=1,resizable=0,width=440, Height=580'); Nwnd.focus();return false;")
        cmdHelp.Attributes.Add("onfocus", "JavaScript:if(document.getElementById('HiddenField1').value==1) __doPostBack('fillCustomListCombo','');")
        txtSize.Attributes.Add("onkeypress", "javascript:return NumericPhoneOnly(event)")
        ' On blur an empty size becomes 50 and anything over 50 is cut to 50: "75" becomes "50",
        ' while "20" stays. fp_saveCustomLabel repeats the same clamp on the server.
        txtSize.Attributes.Add("onblur", "javascript:if(document.getElementById('txtSize').value=='')document.getElementById('txtSize').value='50';else if(parseInt(document.getElementById('txtSize').value) > 50)document.getElementById('txtSize').value='50';")
        txtMask.Enabled = False
        cmbMask.Enabled = False
        cmbDataType.Enabled = False
        txtcaption.Enabled = False
        cmbCustomList.Enabled = False
        cmbUIType.Enabled = False
        cmdDelete.Enabled = False
        cmdUpdate.Enabled = False
        lblMsg.Text = ""

    End Sub

    Private Sub fillUITypeCombo()

    End Sub

    ''' <summary>
    ''' Binds the custom-list combo to every ListID and ListName row and puts a blank choice first.
    ''' The blank choice's value is the empty GUID, the same value fp_saveCustomLabel stores when
    ''' the UI type is not ddListCustom.
    ''' </summary>
    Private Sub fillCustomListCombo()

        Dim drw As DataRow
        Dim dtCustomList As DataTable

        dtCustomList = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), "SELECT ListID, ListName FROM CustomddList")

        drw = Nothing
        drw = dtCustomList.NewRow()
        drw(0) = Guid.Empty
        drw(1) = ""
        ' InsertAt index 0, not Add, so the blank entry is the combo's first and default item.
        dtCustomList.Rows.InsertAt(drw, 0)

        cmbCustomList.DataTextField = "ListName"
        cmbCustomList.DataValueField = "ListID"
        cmbCustomList.DataSource = dtCustomList
        cmbCustomList.DataBind()

    End Sub

    ''' <summary>
    ''' The four data types are bound as plain strings, so each item's text and value are the same.
    ''' Choosing "Date" also forces the UI type to Date when saving.
    ''' </summary>
    Private Sub fillDataTypeCombo()
        Dim AryList As String() = New String() {"Text", "Numeric", "Date", "Currency"}

        cmbDataType.DataSource = AryList
        cmbDataType.DataBind()

    End Sub

    ''' <summary>
    ''' Fills the mask combo with a fixed list of masks, then appends each distinct non-empty mask
    ''' stored in CustomLabel that the fixed list lacks. For example, with the 26 fixed entries, a
    ''' stored "99/99" raises the count to 27, grows the array to 27 slots and goes into index 26.
    ''' </summary>
    Private Sub fillPreDefinedMasks()
        Dim rsPredefineMask As OleDbDataReader
        Dim MaskAryList As String() = New String() {"None(Default)", "999-99-9999", "99-999-9999", "9-9999-9999", "999-999-999", "99-9999-999", "999.99.9999", "99.999.9999", "999.999.999", "(999)-999-9999", "(99)-999-9999", "(9)-999-9999", "9-999-9999", "999-999-9999", "9.999.9999", "9-999-9999", "999-9999", "99-9999999", "&&&", "&&-&", "??-?", "???", "?-??", "&-&&", "&-&-&", "?-?-?"}
        Dim sSql As String
        Dim SavedMaskCount As Integer
        Dim SavedMasks As String()
        Dim rsCmdPredefineMask As OleDbCommand

        rsCmdPredefineMask = New OleDbCommand

        SavedMaskCount = MaskAryList.Length
        ' SavedMasks starts as the same array as MaskAryList. Each ReDim Preserve then makes a
        ' new, longer array, so MaskAryList keeps only the fixed entries and IndexOf always tests
        ' against them. Duplicates among stored masks are prevented by DISTINCT in the query, not
        ' by this check.
        SavedMasks = MaskAryList

        cmbMask.DataSource = Nothing
        Try

            ' Null and empty masks are excluded in SQL, so only real masks can be appended.
            sSql = "Select Distinct cFieldMask from CustomLabel where cFieldMask is Not Null And cFieldMask <> ''"
            rsCmdPredefineMask = New OleDbCommand(sSql, Session("cnGlobal"))
            rsPredefineMask = rsCmdPredefineMask.ExecuteReader

            While rsPredefineMask.Read

                ' IndexOf compares with Equals, so a stored string equal to a fixed mask, such as
                ' "999-9999", is skipped.
                If Array.IndexOf(MaskAryList, rsPredefineMask.Item("cFieldMask")) = -1 Then
                    SavedMaskCount += 1

                    ReDim Preserve SavedMasks(SavedMaskCount - 1)

                    SavedMasks.SetValue(rsPredefineMask.Item("cFieldMask"), SavedMaskCount - 1)


                End If

            End While

            ' Binding happens only after every stored mask has been read. If the query throws,
            ' DataBind is not reached in this call.
            cmbMask.DataSource = SavedMasks
            cmbMask.DataBind()


        Catch ex As Exception
        Finally

            ' The reader is closed before its command is disposed. Both are released whether or
            ' not the read succeeded.
            If Not rsPredefineMask.IsClosed Then
                rsPredefineMask.Close()
            End If

            If Not rsCmdPredefineMask Is Nothing Then
                rsCmdPredefineMask.Dispose()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Loads every CustomLabel row once, then walks root, table nodes and field nodes of the tree.
    ''' Each field node gets a check image when a row exists for its table and field. Its
    ''' NavigateUrl calls fillCustomLabels with that row's stored values, so the browser can fill
    ''' the edit controls without a postback.
    ''' </summary>
    Private Sub getCustomLabelStatus()

        Try

            Dim rootNode As TreeNode
            Dim parentNode As TreeNode
            Dim childNode As TreeNode
            Dim i As Integer
            Dim j As Integer
            Dim NodeName As String
            Dim ParentNodeName As String
            Dim drCustomLabel() As DataRow
            Dim CustomLabelStatus As String


            Try
                Dim da As OleDb.OleDbDataAdapter
                Dim dtCustomLabel As DataTable

                dtCustomLabel = New DataTable
                ' This variable holds the SELECT text first and is reused below as the per-node
                ' status string.
                CustomLabelStatus = "SELECT cFieldCaption, cFieldMask, cFieldName, cFieldType, cTableName, CustomLabelID, FieldSize, UIType, ListID FROM CustomLabel"
                da = New OleDb.OleDbDataAdapter(CustomLabelStatus, CType(Session("cnGlobal"), OleDbConnection))
                da.Fill(dtCustomLabel)

                ' The first node of the tree is treated as the root. Its direct children are
                ' tables and their children are fields.
                rootNode = trvCustomLabel.Nodes.Item(0)

                ' Clicking the root calls clearControls with "Custom Label" instead of loading any
                ' values.
                rootNode.NavigateUrl = "javascript:clearControls(""Custom Label"",this)"

                For i = 0 To rootNode.ChildNodes.Count - 1
                    parentNode = rootNode.ChildNodes(i)
                    parentNode.ToolTip = parentNode.Text

                    For j = 0 To parentNode.ChildNodes.Count - 1
                        childNode = parentNode.ChildNodes(j)
                        NodeName = childNode.Value
                        ParentNodeName = childNode.Parent.Text
                        ' Field values that start with "Custom" in any case get "Custom" replaced
                        ' by "Other", so "Custom1" is looked up as "Other1". fp_saveCustomLabel
                        ' and fp_deleteCustomLabel apply the same mapping, so lookups, inserts and
                        ' deletes all use one stored name.
                        If NodeName.ToUpper.StartsWith("CUSTOM") Then

                            NodeName = NodeName.Replace("Custom", "Other")
                        End If
                        ' The row is matched on the table node's trimmed text and the field node's
                        ' mapped value, not on the field's display text.
                        drCustomLabel = dtCustomLabel.Select("cTableName = '" & parentNode.Text.Trim & "' And cFieldName ='" & NodeName.Trim & "'")

                        If drCustomLabel.Length > 0 Then

                            childNode.ImageUrl = "Check.gif"
                            ' Indexes follow the SELECT column order: 0 caption, 1 mask, 3 type, 6
                            ' FieldSize, 7 UIType and 8 ListID. Field name, table name and
                            ' CustomLabelID are left out. A row with caption "Cell", no mask, type
                            ' Text and size 20 starts "Cell||||Text||20||".
                            CustomLabelStatus = drCustomLabel(0)(0).ToString & "||" & drCustomLabel(0)(1).ToString & "||" & drCustomLabel(0)(3).ToString & "||" & drCustomLabel(0)(6).ToString & "||" & drCustomLabel(0)(7).ToString & "||" & drCustomLabel(0)(8).ToString

                        Else
                            ' With no stored row the browser receives an empty status string and
                            ' the node shows no image.
                            CustomLabelStatus = ""
                            childNode.ImageUrl = ""
                        End If
                        ' The second argument pairs the table text and field display text as
                        ' "Table||Field", unlike the lookup above, which uses the node value.
                        NodeName = ParentNodeName & "||" & childNode.Text
                        ' Both arguments sit inside single-quoted script literals in a javascript:
                        ' URL, so each is passed through fp_encodeScriptArgument first.
                        childNode.NavigateUrl = "javascript:fillCustomLabels('" & fp_encodeScriptArgument(CustomLabelStatus) & "','" & fp_encodeScriptArgument(NodeName) & "','" & trvCustomLabel.ClientID & "')"
                        childNode.ToolTip = childNode.Text

                    Next
                    ' A table node's click calls clearControls with that table's text.
                    parentNode.NavigateUrl = "javascript:clearControls('" & parentNode.Text & "',this)"

                Next

            Catch ex As Exception

            End Try
        Finally

        End Try
    End Sub
    Private Shared Function fp_encodeScriptArgument(ByVal value As String) As String
        Return System.Web.HttpUtility.JavaScriptStringEncode(value).Replace("%", "\u0025")
    End Function

    ''' <summary>
    ''' Reads the two session flags set by fp_getUserSecurityACtivity, so it must run after it.
    ''' Without read rights the response ends with the permission message. Without update rights
    ''' both update and delete buttons and links are disabled.
    ''' </summary>
    Private Sub fp_ImlementSecurities()

        If Session("giCL_AllowRead") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        If Session("giCL_AllowUpdate") = False Then
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Sets read and update rights in session from the security string for area 30. Both rights
    ''' default to True and all three slots default to 1. A slot can revoke a right only when it
    ''' holds 0 and gb_SecurityOn is True.
    ''' </summary>
    Private Function fp_getUserSecurityACtivity(ByVal UID As String) As Boolean

        Dim sSecurity As String
        Dim i As Short
        Dim iCount As Int16 = 0
        Dim byteSecurities(2) As Byte

        Session("giCL_AllowRead") = True
        Session("giCL_AllowUpdate") = True

        For iCount = 0 To 2

            ' The string "1" is converted to the byte 1.
            byteSecurities(iCount) = "1"

        Next

        sSecurity = gf_GetSecuritySettings(30, Session("gs_UserID"), Session("cnGlobal"), True, False)
        ' Empty positions between separators are filled with 1. Replace skips overlapping matches,
        ' so runs of empties need more than one pass: "1|||0" becomes "1|1||0" after the first
        ' pass and "1|1|1|0" after the second.
        sSecurity = sSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' Stepping by 2 reads one character per value, assuming single-character values with
        ' single separators. "0|1|1" yields slot values 0, 1 and 1 from positions 0, 2 and 4. Once
        ' i passes 2, the writes throw and the empty Catch blocks absorb them, so only the first
        ' three values count.
        For iCount = 0 To Len(Trim(sSecurity)) - 1 Step 2

            Try
                ' The slot is reset to 1 before it is overwritten, so a failed Substring or
                ' conversion leaves it at 1.
                byteSecurities(i) = "1"
            Catch
            End Try

            Try
                ' The character is converted to a byte. A non-digit character throws, which is
                ' caught, and the slot keeps 1.
                byteSecurities(i) = sSecurity.Substring(iCount, 1)
            Catch
            End Try

            i += 1
        Next


        ' Slot 0 controls reading and slot 1 controls updating. Slot 2 is filled but not consulted
        ' here.
        If Session("gb_SecurityOn") = True Then
            If byteSecurities(0) = (0) Then
                Session("giCL_AllowRead") = False
            End If

            If byteSecurities(1) = (0) Then
                Session("giCL_AllowUpdate") = False
            End If

        End If

    End Function
    ''' <summary>
    ''' Only a successful save rebuilds the tree marks and the mask combo, so a newly used mask
    ''' shows up in the list.
    ''' </summary>
    Protected Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click

        If fp_saveCustomLabel() Then
            getCustomLabelStatus()
            fillPreDefinedMasks()
            lblMsg.Text = "Data Updated Successfully"
        End If

    End Sub

    ''' <summary>
    ''' Reads the selected field from lblFieldName, mapping "(Label)" to "Caption", and the table
    ''' from lblTableName. When hidoprstatus is "1" the values go to every table in a fixed group
    ''' for that field; otherwise only the selected table is changed. An existing row is updated and
    ''' a missing one is inserted. It returns True only when the database update, the session
    ''' refresh and the log write have all finished without an exception.
    ''' </summary>
    Private Function fp_saveCustomLabel() As Boolean
        Dim sSql As String
        Dim dad As OleDb.OleDbDataAdapter
        Dim rsCustomLabel As DataTable
        Dim cmd As OleDb.OleDbCommandBuilder
        Dim drCustomLabel() As DataRow
        Dim drw As DataRow
        Dim blnResult As Boolean
        Dim operationStatus As String = Request.Form("hidoprstatus")
        Dim NodeName As String
        Dim ParentNodeName As String

        If Request.Form("lblFieldName") IsNot Nothing Then
            If Request.Form("lblFieldName") <> "" Then
                If Request.Form("lblFieldName") = "(Label)" Then
                    NodeName = "Caption"
                Else
                    NodeName = Request.Form("lblFieldName").ToString()
                End If
            End If
        End If
        ParentNodeName = Request.Form("lblTableName")

        Dim Caption As String = txtcaption.Text.Trim
        Dim datatype As String = cmbDataType.Text
        Dim Mask As String = txtMask.Text.Trim
        ' Repeats the browser's clamp: "" and "120" both become "50". The clamped text is written
        ' back into the textbox before it is read.
        If txtSize.Text.Trim = "" Then
            txtSize.Text = "50"
        ElseIf CInt(txtSize.Text.Trim) > 50 Then
            txtSize.Text = "50"
        End If
        Dim size As String = txtSize.Text
        Dim Uitype As String = cmbUIType.SelectedValue
        Dim ListID As String = cmbCustomList.SelectedValue
        ' A Date data type always forces the Date UI type, whatever the UI combo shows.
        If datatype = "Date" Or datatype = "ddDate" Then
            Uitype = "Date"
        End If
        ' A list link is kept only for the ddListCustom UI type. Any other type stores the empty
        ' GUID, the same value as the blank entry in fillCustomListCombo.
        If Not Uitype = "ddListCustom" Then
            ListID = Guid.Empty.ToString()
        End If

        If NodeName.ToUpper.StartsWith("CUSTOM") Then

            NodeName = NodeName.Replace("Custom", "Other")
        End If
        ' The whole table is loaded so matching rows can be found in memory with Select. The
        ' command builder then derives the insert and update commands from this single-table
        ' SELECT for dad.Update.
        sSql = "SELECT * FROM CustomLabel;"
        dad = New OleDb.OleDbDataAdapter(sSql, CType(Session("CnGlobal"), OleDbConnection))

        rsCustomLabel = New DataTable
        cmd = New OleDb.OleDbCommandBuilder(dad)
        dad.Fill(rsCustomLabel)

        Try
            ' In global mode the matched case copies its table names to the front of the ten-slot
            ' array and sets Count to the last index. For "Phone", Employee, Client and Vendor are
            ' copied, Count is 2 and the loop runs for indexes 0 to 2. The groups match those used
            ' by fp_deleteCustomLabel.
            If operationStatus = "1" Then
                Dim Count As Integer = 0
                Dim Tablename() As String = {"", "", "", "", "", "", "", "", "", ""}
                Select Case NodeName
                    Case "State Label"
                        Dim Tablename1() As String = {"Project", "Employee", "Client", "Vendor", "Client Contact", "Company"}
                        Tablename1.CopyTo(Tablename, 0)
                        Count = Tablename1.Length - 1
                    Case "Zip Label"
                        Dim Tablename2() As String = {"Project", "Employee", "Client", "Vendor", "Client Contact", "Company"}
                        Tablename2.CopyTo(Tablename, 0)
                        Count = Tablename2.Length - 1
                    Case "State"
                        Dim Tablename3() As String = {"Project", "Employee", "Client", "Vendor", "Client Contact", "Company"}
                        Tablename3.CopyTo(Tablename, 0)
                        Count = Tablename3.Length - 1
                    Case "Zip"
                        Dim Tablename4() As String = {"Project", "Employee", "Client", "Vendor", "Client Contact", "Company"}
                        Tablename4.CopyTo(Tablename, 0)
                        Count = Tablename4.Length - 1
                    Case "Phone"
                        Dim Tablename5() As String = {"Employee", "Client", "Vendor"}
                        Tablename5.CopyTo(Tablename, 0)
                        Count = Tablename5.Length - 1
                    Case "Fax"
                        Dim Tablename6() As String = {"Employee", "Client", "Vendor", "Company"}
                        Tablename6.CopyTo(Tablename, 0)
                        Count = Tablename6.Length - 1
                    Case "FedID Label"
                        Dim Tablename7() As String = {"Client"}
                        Tablename7.CopyTo(Tablename, 0)
                        Count = Tablename7.Length - 1
                    Case "SSN Label"
                        Dim Tablename8() As String = {"Employee"}
                        Tablename8.CopyTo(Tablename, 0)
                        Count = Tablename8.Length - 1
                    Case "CoTaxID"
                        Dim Tablename9() As String = {"Company"}
                        Tablename9.CopyTo(Tablename, 0)
                        Count = Tablename9.Length - 1
                    Case "Check"
                        Dim Tablename10() As String = {"Company"}
                        Tablename10.CopyTo(Tablename, 0)
                        Count = Tablename10.Length - 1
                End Select

                For iLoopCount As Integer = 0 To Count

                    ' Only the first matching row is changed, since each table and field pair is
                    ' expected to have a single row.
                    drCustomLabel = rsCustomLabel.Select("cTableName = '" & Tablename(iLoopCount).Trim() & "' And cFieldName ='" & NodeName.Trim & "'")
                    If drCustomLabel.Length = 0 Then
                        drw = rsCustomLabel.NewRow()

                        With drw
                            ' A new row gets a fresh GUID. Type, caption, mask, size and UI type
                            ' are set only when they have a value, and the rest are left unset.
                            .Item("CustomLabelID") = Guid.NewGuid()
                            .Item("cTableName") = Tablename(iLoopCount).Trim()
                            .Item("cFieldName") = NodeName

                            If Not datatype = "" Then

                                .Item("cFieldtype") = datatype

                            End If

                            If Not Caption = "" Then

                                .Item("cFieldCaption") = Caption

                            End If
                            ' "None(Default)" is the first mask choice and is never stored as a
                            ' mask. Neither it nor a blank value clears a mask already stored.
                            If Not Mask = "" And Not Mask = "None(Default)" Then

                                .Item("cFieldMask") = Mask

                            End If

                            If Not size = "" Then

                                .Item("FieldSize") = size


                            End If

                            If Not Uitype = "" Then
                                .Item("UIType") = Uitype
                            End If
                            ' ListID and a UTC LastUpdated value are written on every insert and
                            ' update, unlike the optional fields above.
                            .Item("ListID") = ListID
                            .Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                        End With
                        rsCustomLabel.Rows.Add(drw)

                    Else
                        ' For existing rows a blank control leaves the stored value unchanged.
                        ' Only non-empty values overwrite it.
                        If Not datatype = "" Then

                            drCustomLabel(0).Item("cFieldtype") = datatype

                        End If

                        If Not Caption = "" Then

                            drCustomLabel(0).Item("cFieldCaption") = Caption

                        End If
                        If Not Mask = "" And Not Mask = "None(Default)" Then

                            drCustomLabel(0).Item("cFieldMask") = Mask

                        End If

                        If Not size = "" Then

                            drCustomLabel(0).Item("FieldSize") = size

                        End If

                        If Not Uitype = "" Then
                            drCustomLabel(0).Item("UIType") = Uitype
                        End If

                        drCustomLabel(0).Item("ListID") = ListID
                        drCustomLabel(0).Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                    End If

                Next


            Else
                ' In single-table mode the posted table name picks the row. Otherwise the same
                ' insert-or-update rules as the global branch apply.
                drCustomLabel = rsCustomLabel.Select("cTableName = '" & ParentNodeName.Trim() & "' And cFieldName ='" & NodeName.Trim & "'")
                If drCustomLabel.Length = 0 Then

                    drw = rsCustomLabel.NewRow()


                    With drw
                        .Item("CustomLabelID") = Guid.NewGuid()
                        .Item("cTableName") = ParentNodeName
                        .Item("cFieldName") = NodeName

                        If Not datatype = "" Then

                            .Item("cFieldtype") = datatype

                        End If

                        If Not Caption = "" Then

                            .Item("cFieldCaption") = Caption

                        End If

                        If Not Mask = "" And Not Mask = "None(Default)" Then

                            .Item("cFieldMask") = Mask

                        End If

                        If Not size = "" Then

                            .Item("FieldSize") = size

                        End If

                        If Not Uitype = "" Then
                            .Item("UIType") = Uitype
                        End If
                        .Item("ListID") = ListID
                        .Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                    End With
                    rsCustomLabel.Rows.Add(drw)
                Else
                    If Not datatype = "" Then

                        drCustomLabel(0).Item("cFieldtype") = datatype

                    End If

                    If Not Caption = "" Then

                        drCustomLabel(0).Item("cFieldCaption") = Caption

                    End If

                    If Not Mask = "" And Not Mask = "None(Default)" Then

                        drCustomLabel(0).Item("cFieldMask") = Mask

                    End If

                    If Not size = "" Then

                        drCustomLabel(0).Item("FieldSize") = size

                    End If
                    If Not Uitype = "" Then
                        drCustomLabel(0).Item("UIType") = Uitype
                    End If
                    drCustomLabel(0).Item("ListID") = ListID
                    drCustomLabel(0).Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                End If
            End If

            ' dad.Update sends every added and modified row in one call. After it, only the
            ' session caption for the posted table and field is refreshed, even when several
            ' tables were written in global mode.
            dad.Update(rsCustomLabel)
            fp_updateCustomSession(ParentNodeName.Trim, NodeName.Trim, Caption)
            blnResult = True
            WriteToEventLogFile(Session("gs_UserID").ToString(), "Settings", "Modify", "Custom Label")

        Catch ex As Exception
        End Try
        Return blnResult

    End Function

    ''' <summary>
    ''' Copies a saved caption into the session key that holds that table's or field's display text,
    ''' matching both names in upper case. An empty value restores that key's default text. For
    ''' example, ("Client", "Caption", "Customer") sets Client_CustomLabel to "Customer", and a
    ''' later delete sets it back to "Client".
    ''' </summary>
    Private Sub fp_updateCustomSession(ByVal sParentText As String, ByVal sText As String, ByVal newValue As String)

        Try

            Select Case UCase(sParentText.Trim)
                Case "COMPANY"
                    Select Case UCase(sText.Trim)
                        Case "CAPTION"
                            If Not newValue = "" Then
                                Session("CompanyCustomLabel") = newValue
                            Else
                                Session("CompanyCustomLabel") = "Company"
                            End If
                        Case "MAIN EXPENSE TAX (MET)"
                            If Not newValue = "" Then
                                Session("CMainExpenseTax") = newValue
                            Else
                                Session("CMainExpenseTax") = "Main Expense Tax"
                            End If
                        Case "MAIN SERVICE TAX (MST)"
                            If Not newValue = "" Then
                                Session("CMainServiceTax") = newValue
                            Else
                                Session("CMainServiceTax") = "Main Service Tax"
                            End If
                        Case "NET BILL"
                            If Not newValue = "" Then
                                Session("NetBill_CustomLabel") = newValue
                            Else
                                Session("NetBill_CustomLabel") = "Net Bill"
                            End If
                        Case "HOURS"
                            If Not newValue = "" Then
                                Session("Hours_CustomLabel") = newValue
                            Else
                                Session("Hours_CustomLabel") = "Hours"
                            End If
                        Case "INVOICE"
                            If Not newValue = "" Then
                                Session("Invoice_CustomLabel") = newValue
                            Else
                                Session("Invoice_CustomLabel") = "Invoice"
                            End If
                        Case "LATE FEE"
                            If Not newValue = "" Then
                                Session("LateFee_CustomLabel") = newValue
                            Else
                                Session("LateFee_CustomLabel") = "Late Fee"
                            End If
                        Case "CHECK"
                            If Not newValue = "" Then
                                Session("CMainCheck") = newValue
                            Else
                                ' An empty check caption falls back to "Check" when the current
                                ' region's display name is United States, and to "Cheque"
                                ' otherwise.
                                If System.Globalization.RegionInfo.CurrentRegion.DisplayName.ToString.ToUpper = "UNITED STATES" Then
                                    HttpContext.Current.Session("CMainCheck") = "Check"
                                Else
                                    HttpContext.Current.Session("CMainCheck") = "Cheque"
                                End If
                            End If
                        ' Field "ALL" under Company resets that table's seven caption keys to
                        ' their defaults in one step.
                        Case "ALL"
                            Session("CompanyCustomLabel") = "Company"
                            Session("CMainExpenseTax") = "Main Expense Tax"
                            Session("CMainServiceTax") = "Main Service Tax"
                            Session("NetBill_CustomLabel") = "Net Bill"
                            Session("Hours_CustomLabel") = "Hours"
                            Session("Invoice_CustomLabel") = "Invoice"
                            Session("LateFee_CustomLabel") = "Late Fee"

                    End Select
                Case "EMPLOYEE"
                    Select Case UCase(sText.Trim)
                        ' For tables with a single caption key, field "ALL" is handled like
                        ' "Caption". Delete passes an empty value, so the default is restored.
                        Case "CAPTION", "ALL"
                            If Not newValue = "" Then
                                Session("gs_Employee_CusLabels_0") = newValue
                            Else
                                Session("gs_Employee_CusLabels_0") = "Employee"
                            End If

                    End Select
                Case "TIME ENTRY"
                    Select Case UCase(sText.Trim)
                        Case "CAPTION"
                            If Not newValue = "" Then
                                Session("TECustomLabel") = newValue
                            Else
                                Session("TECustomLabel") = "Time Entry"
                            End If
                        Case "FLAG1"
                            If Not newValue = "" Then
                                Session("TECustomLabelFlag1") = newValue
                            Else
                                Session("TECustomLabelFlag1") = "Flag 1"
                            End If
                        Case "FLAG2"
                            If Not newValue = "" Then
                                Session("TECustomLabelFlag2") = newValue
                            Else
                                Session("TECustomLabelFlag2") = "Flag 2"
                            End If
                        Case "FLAG3"
                            If Not newValue = "" Then
                                Session("TECustomLabelFlag3") = newValue
                            Else
                                Session("TECustomLabelFlag3") = "Flag 3"
                            End If
                        Case "B-Hrs"
                            If Not newValue = "" Then
                                Session("B-Hrs") = newValue
                            Else
                                Session("B-Hrs") = "B-Hrs"
                            End If
                        ' Field "ALL" under Time Entry resets the caption and its three flag
                        ' captions to their defaults.
                        Case "ALL"
                            Session("TECustomLabel") = "Time Entry"
                            Session("TECustomLabelFlag1") = "Flag 1"
                            Session("TECustomLabelFlag2") = "Flag 2"
                            Session("TECustomLabelFlag3") = "Flag 3"

                    End Select
                Case "VENDOR"
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If Not newValue = "" Then
                                Session("VNDRCustonLabel") = newValue
                            Else
                                Session("VNDRCustonLabel") = "Vendor"
                            End If
                    End Select
                Case "EXPENSE LOG"
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If Not newValue = "" Then
                                Session("ELCustomLabel") = newValue
                            Else
                                Session("ELCustomLabel") = "Expense Log"
                            End If
                        Case "FLAG1"
                            If Not newValue = "" Then
                                Session("ELCustomLabelFlag1") = newValue
                            Else
                                Session("ELCustomLabelFlag1") = "Flag1"
                            End If
                        Case "FLAG2"
                            If Not newValue = "" Then
                                Session("ELCustomLabelFlag2") = newValue
                            Else
                                Session("ELCustomLabelFlag2") = "Flag2"
                            End If
                        Case "FLAG3"
                            If Not newValue = "" Then
                                Session("ELCustomLabelFlag3") = newValue
                            Else
                                Session("ELCustomLabelFlag3") = "Flag3"
                            End If


                    End Select
                Case "PROJECT"
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If Not newValue = "" Then
                                Session("gs_Project_CusLabels_0") = newValue
                            Else
                                Session("gs_Project_CusLabels_0") = "Project"
                            End If

                    End Select
                Case "EXPENSE CODE"
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If Not newValue = "" Then
                                Session("EC_CustomLabel") = newValue
                            Else
                                Session("EC_CustomLabel") = "Expense"
                            End If
                    End Select

                Case "CLIENT"
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If Not newValue = "" Then
                                Session("Client_CustomLabel") = newValue
                            Else
                                Session("Client_CustomLabel") = "Client"
                            End If
                    End Select

                Case "ACTIVITY CODE"
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If Not newValue = "" Then
                                Session("Activity_CustomLabel") = newValue
                            Else
                                Session("Activity_CustomLabel") = "Activity"
                            End If
                    End Select

                Case "BUDGET"
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If Not newValue = "" Then
                                Session("Budget_CustomLabel") = newValue
                            Else
                                Session("Budget_CustomLabel") = "Budget"
                            End If
                    End Select

                Case "ESTIMATE"
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If Not newValue = "" Then
                                Session("Estimate_CustomLabel") = newValue
                            Else
                                Session("Estimate_CustomLabel") = "Estimate"
                            End If
                    End Select

                Case "PURCHASE ORDER"
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If Not newValue = "" Then
                                Session("PurchaseOrder_CustomLabel") = newValue
                            Else
                                Session("PurchaseOrder_CustomLabel") = "Purchase Order"
                            End If
                    End Select

                Case "CLIENT CONTACT"
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If Not newValue = "" Then
                                Session("ClientCon_CustomLabel") = newValue
                            Else
                                Session("ClientCon_CustomLabel") = "Client Contact"
                            End If
                    End Select

                ' Table "ALL" comes from delete mode 2. It resets every key listed here to its
                ' default text.
                Case "ALL"
                    Session("CompanyCustomLabel") = "Company"
                    Session("CMainExpenseTax") = "Main Expense Tax"
                    Session("CMainServiceTax") = "Main Service Tax"
                    Session("NetBill_CustomLabel") = "Net Bill"
                    Session("Hours_CustomLabel") = "Hours"
                    Session("Invoice_CustomLabel") = "Invoice"
                    Session("LateFee_CustomLabel") = "Late Fee"
                    Session("gs_Employee_CusLabels_0") = "Employee"
                    Session("TECustomLabel") = "Time Entry"
                    Session("TECustomLabelFlag1") = "Flag 1"
                    Session("TECustomLabelFlag2") = "Flag 2"
                    Session("TECustomLabelFlag3") = "Flag 3"
                    Session("VNDRCustonLabel") = "Vendor"
                    Session("ELCustomLabel") = "Expense Log"
                    Session("gs_Project_CusLabels_0") = "Project"
                    Session("EC_CustomLabel") = "Expense"
                    Session("Client_CustomLabel") = "Client"
                    Session("Activity_CustomLabel") = "Activity"
                    Session("Budget_CustomLabel") = "Budget"
                    Session("Estimate_CustomLabel") = "Estimate"
                    Session("ClientCon_CustomLabel") = "Client Contact"
                    Session("PurchaseOrder_CustomLabel") = "Purchase Order"

            End Select
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Link form of the update button: same save, message and refresh.
    ''' </summary>
    Protected Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click

        If fp_saveCustomLabel() Then
            lblMsg.Text = "Data Updated Successfully"
            getCustomLabelStatus()
            fillPreDefinedMasks()
        End If
    End Sub

    ''' <summary>
    ''' Registers a script block that calls LogoutNavigator when the returned page loads. Using the
    ''' same type and key "Alert Message" means it is registered at most once per request.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click

        Page.ClientScript.RegisterClientScriptBlock(GetType(CustomLabel), "Alert Message", "<script language=Javascript>  LogoutNavigator(); </script>")

    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click

        Page.ClientScript.RegisterClientScriptBlock(GetType(CustomLabel), "Alert Message", "<script language=Javascript>  LogoutNavigator(); </script>")

    End Sub

    ''' <summary>
    ''' After deleting, the tree marks and mask list are rebuilt, so cleared fields lose their check
    ''' image and masks no longer stored drop out of the list.
    ''' </summary>
    Protected Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click


        fp_deleteCustomLabel()
        lblMsg.Text = "Data Deleted Successfully"
        getCustomLabelStatus()
        fillPreDefinedMasks()
    End Sub

    ''' <summary>
    ''' Builds one DELETE from hidoprstatus. "1" removes the field from its fixed table group, "0"
    ''' removes one table and field, "2" removes every row and "3" removes every row for one table.
    ''' Single quotes in posted names are doubled before they go into the SQL. It then resets the
    ''' affected session captions by passing an empty value to fp_updateCustomSession.
    ''' </summary>
    Private Function fp_deleteCustomLabel() As Boolean
        Dim operationStatus As String = Request.Form("hidoprstatus")
        Dim Tablename As String
        Dim sDeleteCmd As String = String.Empty
        Dim NodeName As String = Request.Form("lblFieldName")
        Tablename = Request.Form("lblTableName")
        If Request.Form("lblFieldName") IsNot Nothing Then
            If Request.Form("lblFieldName") <> "" Then
                If Request.Form("lblFieldName") = "(Label)" Then
                    NodeName = "Caption"
                Else
                    NodeName = Request.Form("lblFieldName").ToString()
                End If
            End If
        End If

        If NodeName.ToUpper.StartsWith("CUSTOM") Then

            NodeName = NodeName.Replace("Custom", "Other")
        End If

        Dim Tablevalue As String = String.Empty
        Try
            Select Case operationStatus
                Case "1"
                    Select Case (NodeName)
                        Case "State Label"
                            Tablevalue = "'Project','Employee','Client','Vendor','Client Contact','Company'"
                        Case "Zip Label"
                            Tablevalue = "'Project','Employee','Client','Vendor','Client Contact','Company'"
                        Case "State"
                            Tablevalue = "'Project','Employee','Client','Vendor','Client Contact','Company'"
                        Case "Zip"
                            Tablevalue = "'Project','Employee','Client','Vendor','Client Contact','Company'"
                        Case "Phone"
                            Tablevalue = "'Employee','Client','Vendor'"
                        Case "Fax"
                            Tablevalue = "'Employee','Client','Vendor','Company'"
                        Case "FedID Label"
                            Tablevalue = "'Client'"
                        Case "SSN Label"
                            Tablevalue = "'Employee'"
                        Case "CoTaxID"
                            Tablevalue = "'Company'"
                        Case "Check"
                            Tablevalue = "'Company'"
                    End Select
                    ' For "Fax" this yields DELETE FROM CustomLabel WHERE cTableName IN
                    ' ('Employee','Client','Vendor','Company') AND cFieldName = 'Fax'.
                    sDeleteCmd = "DELETE FROM CustomLabel WHERE cTableName IN " & "(" & Tablevalue & ")" & " AND cFieldName = '" & Replace(NodeName, "'", "''") & "'"
                Case "0"
                    sDeleteCmd = "DELETE FROM CustomLabel WHERE cTableName = '" & Replace(Tablename, "'", "''") & "' AND cFieldName = '" & Replace(NodeName, "'", "''") & "'"
                Case "2"
                    ' Mode 2 sets both names to "ALL" so fp_updateCustomSession resets every
                    ' caption key it knows.
                    sDeleteCmd = "DELETE FROM CustomLabel"
                    Tablename = "ALL"
                    NodeName = "ALL"
                Case "3"
                    sDeleteCmd = "DELETE FROM CustomLabel WHERE cTableName='" & Replace(Tablename, "'", "''") & "'"
                    ' Mode 3 keeps the posted table but sets the field to "ALL", so every caption
                    ' key of that table is reset.
                    NodeName = "ALL"

            End Select
            ' The statement runs through gf_ExecuteQuery with the session connection.
            gf_ExecuteQuery(Session("cnGlobal"), sDeleteCmd)

            ' The empty value makes fp_updateCustomSession restore default captions for the table
            ' and field named here. In mode 1 that is only the posted table, not the whole group.
            fp_updateCustomSession(Tablename.Trim, NodeName.Trim, "")
            WriteToEventLogFile(Session("gs_UserID").ToString(), "Settings", "Delete", "Custom Label")
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Link form of the delete button: same delete, message and refresh.
    ''' </summary>
    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click

        fp_deleteCustomLabel()
        lblMsg.Text = "Data Deleted Successfully"

        getCustomLabelStatus()
        fillPreDefinedMasks()
    End Sub

    ''' <summary>
    ''' Opens the "Custom Labels File(List)" report through gp_OpenReport with the current session
    ''' and page.
    ''' </summary>
    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click

        gp_OpenReport("Custom Labels File(List)", Session, Page, True, False)

    End Sub

    ''' <summary>
    ''' Link form of the print button, calling the same report.
    ''' </summary>
    Protected Sub lnkPrint_Click(sender As Object, e As EventArgs) Handles lnkPrint.Click
        gp_OpenReport("Custom Labels File(List)", Session, Page, True, False)
    End Sub


End Class
