' Turns stored permission strings and custom captions into Session flags and control states for
' the employee view. The two security readers parse a pipe-delimited settings string into a byte
' array of flags. Each first resets its Session permission keys to allowed, then clears only those
' whose slot holds 0. fp_ImplementEmployeeSecurity and fp_HideShowControls read those keys to
' enable, disable or hide controls, so the employee reader must run before them.
' fp_GetEmployeeCustomLabel puts default captions in Session, overrides them from the CustomLabel
' table and copies them onto the form's labels.
Imports System.Data.OleDb
Partial Class Employee_EmployeeView
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Sets Session("AllowAddNew_Vend") from slot 3 of the vendor settings string; when security is
    ''' off, adding new vendors stays allowed.
    ''' </summary>
    Private Sub fp_GetVendorSecurity(ByVal UID As String)
        Dim sSecure As String
        Dim Cntr As Int16
        Dim iLen As Int16
        Dim liCntr As Int16
        Dim SecArray(13) As Byte
        ' Every slot starts at 1, meaning allowed, so flags missing from a short settings string
        ' stay allowed; the string "1" converts to the byte 1.
        For Cntr = 0 To 13
            SecArray(Cntr) = "1"
        Next Cntr
        Session("AllowAddNew_Vend") = True


        If Session("gb_SecurityOn") = True Then
            sSecure = mdlGProc.gf_GetSecuritySettings(29, UID, Session("cnGlobal"), True, False)
            ' String.Replace does not rescan the text it inserts, so "|||" becomes "|1||" after
            ' one pass and "|1|1|" after the second; the repeated passes fill empty fields with 1
            ' so they read as allowed.
            sSecure = sSecure.Replace("||", "|1|")
            sSecure = sSecure.Replace("||", "|1|")
            sSecure = sSecure.Replace("||", "|1|")

            ' With a leading pipe, both the first and the last character are dropped, which
            ' expects a trailing pipe too: "|1|0|1|" becomes "1|0|1".
            If Left(sSecure, 1) = "|" Then
                sSecure = Mid$(sSecure, 2, sSecure.Length - 2)
            End If

            ' iLen is the last index of the trimmed string; an empty string gives -1, and the loop
            ' below then does not run.
            iLen = Len(Trim(sSecure)) - 1
            liCntr = 0
            Dim liNextCntr As Int16 = 0
            ' One character is read from every even position: in "1|0|1", positions 0, 2 and 4
            ' give 1, 0 and 1 for slots 0, 1 and 2. A flag longer than one character would shift
            ' every later slot.
            For Cntr = liCntr To iLen Step 2
                ' Get rid of other formats.
                Try
                    ' Resetting the slot to 1 first means a character that cannot convert to a
                    ' byte leaves it allowed. Once liNextCntr passes the last slot, both
                    ' assignments throw and are swallowed, so extra fields are ignored.
                    SecArray(liNextCntr) = "1"
                Catch ex As Exception
                End Try
                Try
                    SecArray(liNextCntr) = sSecure.Substring(Cntr, 1)
                Catch ex As Exception
                End Try
                liNextCntr = liNextCntr + 1
            Next

            'add new      
            If SecArray(3) = 0 Then
                ' Slot 3 is the only vendor flag applied; the other parsed slots are not read
                ' here.
                Session("AllowAddNew_Vend") = False
            End If

        End If

    End Sub
    ''' <summary>
    ''' Resets every employee permission key to True, then, when security is on, clears each key
    ''' whose slot in the settings string is 0. The reset runs on every call because Session values
    ''' outlive the request and would otherwise carry an earlier denial.
    ''' </summary>
    Private Sub fp_GetEmployeeSecurity(ByVal UID As String)
        Dim sSecure As String
        Dim Cntr As Int16
        Dim iLen As Int16
        Dim liCntr As Int16
        Dim SecArray(14) As Byte

        Session("AllowToUse_Emp") = True
        Session("AllowUpdate_Emp") = True
        Session("AllowDelete_Emp") = True
        Session("AllowAddNew_Emp") = True
        Session("AllowReadUpdateDeleteAll_Emp") = True
        Session("AllowGroupToUse_Emp") = True
        Session("AllowGroupUpdate_Emp") = True
        Session("AllowGroupDelete_Emp") = True
        Session("AllowReminders_Emp") = True
        Session("AllowReadRate_Emp") = True
        Session("AllowReadUpdate_Emp_whomIManage") = True

        Session("showCostOnPerformanceTab") = True

        ' The employee array has 15 slots, 0 to 14, all starting as allowed.
        For Cntr = 0 To 14
            SecArray(Cntr) = "1"
        Next Cntr

        If Session("gb_SecurityOn") = True Then
            sSecure = mdlGProc.gf_GetSecuritySettings(9, UID, Session("cnGlobal"), True, False)
            ' Same three-pass fill of empty fields with 1 as in fp_GetVendorSecurity.
            sSecure = sSecure.Replace("||", "|1|")
            sSecure = sSecure.Replace("||", "|1|")
            sSecure = sSecure.Replace("||", "|1|")

            If Left(sSecure, 1) = "|" Then
                sSecure = Mid$(sSecure, 2, sSecure.Length - 2)
            End If

            iLen = Len(Trim(sSecure)) - 1
            liCntr = 0
            Dim liNextCntr As Int16 = 0
            ' Same even-position parse as the vendor reader; fields beyond slot 14 are dropped by
            ' the swallowed exceptions.
            For Cntr = liCntr To iLen Step 2
                ' Get rid of other formats.
                Try
                    SecArray(liNextCntr) = "1"
                Catch ex As Exception
                End Try
                Try
                    SecArray(liNextCntr) = sSecure.Substring(Cntr, 1)
                Catch ex As Exception
                End Try
                liNextCntr = liNextCntr + 1
            Next

            'read update delete
            If SecArray(0) = 0 Then
                Session("AllowToUse_Emp") = False
            End If

            If Session("AllowToUse_Emp") = False Then
                ' Without use permission the request stops here: the permission message is the
                ' whole response, and Response.End ends the request before any later slot is
                ' applied.
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            ElseIf Session("AllowToUse_Emp") = False And Session("AllowReadUpdate_Emp_whomIManage") = True Then

            End If

            'update
            If SecArray(1) = 0 Then
                ' Slots 1 to 7 and 10 to 13 each clear the key named in their comment; slots 8, 9
                ' and 14 are parsed but not read here.
                Session("AllowUpdate_Emp") = False
            End If

            'delete
            If SecArray(2) = 0 Then
                Session("AllowDelete_Emp") = False
            End If

            'add new
            If SecArray(3) = 0 Then
                Session("AllowAddNew_Emp") = False
            End If

            'Read Update Delete for the whole company
            If SecArray(4) = 0 Then
                Session("AllowReadUpdateDeleteAll_Emp") = False
            End If

            'get group options
            If SecArray(5) = 0 Then
                Session("AllowGroupToUse_Emp") = False
            End If

            'update group
            If SecArray(6) = 0 Then
                Session("AllowGroupUpdate_Emp") = False
            End If

            'delete group
            If SecArray(7) = 0 Then
                Session("AllowGroupDelete_Emp") = False
            End If


            'my reminders
            If SecArray(10) = 0 Then
                Session("AllowReminders_Emp") = False
            End If


            'read rate
            If SecArray(11) = 0 Then
                Session("AllowReadRate_Emp") = False
            End If

            'read update for employees whom I manage
            If SecArray(12) = 0 Then
                Session("AllowReadUpdate_Emp_whomIManage") = False
            End If

            'show cost on the performaces tab
            If SecArray(13) = 0 Then
                Session("showCostOnPerformanceTab") = False
            End If

        End If
        ' Runs whether or not security is on. ViewState gets the string "True" only when both
        ' single-setting calls return True, and the value travels with the page across postbacks.
        If mdlGProc.gf_GetSingleSecuritySetting(11, 0, 7) = True And mdlGProc.gf_GetSingleSecuritySetting(11, 1, 7) = True Then
            ' if the employee and companies have sfs security on then allow the update of sfs information
            Me.ViewState("SFSUpdateSecurity") = "True"
        Else
            Me.ViewState("SFSUpdateSecurity") = "False"
        End If

    End Sub
    ''' <summary>
    ''' Copies the Session flags set by fp_GetEmployeeSecurity onto buttons, links, cost columns and
    ''' rate boxes, so it must run after that method.
    ''' </summary>
    Private Sub fp_ImplementEmployeeSecurity()


        'Add New Employee security
        cmdNew.Enabled = Session("AllowAddNew_Emp")
        lnkNew.Enabled = Session("AllowAddNew_Emp")

        'Save Security

        If txtEmpID.Enabled = True Then
            ' When the ID box is editable, Save follows add-new permission; when it is not, Save
            ' follows update permission.
            lnkSave.Enabled = Session("AllowAddNew_Emp")
            cmdSave.Enabled = Session("AllowAddNew_Emp")
        Else
            lnkSave.Enabled = Session("AllowUpdate_Emp")
            cmdSave.Enabled = Session("AllowUpdate_Emp")

        End If


        'Clone
        cmdClone.Enabled = Session("AllowAddNew_Emp")
        lnkClone.Enabled = Session("AllowAddNew_Emp")

        'Since you are probably able to add new for the whole company if you can see the rest of the company then hide the clone button
        cmdClone.Enabled = cmdClone.Enabled And Session("AllowReadUpdateDeleteAll_Emp")
        lnkClone.Enabled = lnkClone.Enabled And Session("AllowReadUpdateDeleteAll_Emp")

        'Group
        cmdGroup.Enabled = Session("AllowGroupToUse_Emp")
        lnkGroup.Enabled = Session("AllowGroupToUse_Emp")

        'cost on performance tab
        td_cost.Visible = Session("showCostOnPerformanceTab")
        td_billablecost.Visible = Session("showCostOnPerformanceTab")
        td_billedcost.Visible = Session("showCostOnPerformanceTab")

        If Session("showCostOnPerformanceTab") Then
            ' The table width is set only when the cost columns are shown.
            table_grossmargins.Style.Add("width", "340")
        End If

        'don't read the rates so don't let them be seen.
        If Session("AllowReadRate_Emp") = False Then

            ' The rate boxes are cleared as well as disabled, so their values are not rendered
            ' unless something later refills them.
            txtEmpBR.Text = ""
            txtEmpBR.Enabled = False

            txtEmpBROT.Text = ""
            txtEmpBROT.Enabled = False

            txtEmpCR.Text = ""
            txtEmpCR.Enabled = False

            txtEmpCROT.Text = ""
            txtEmpCROT.Enabled = False
        End If

        'don't update the groups

        If Session("AllowGroupUpdate_Emp") Is Nothing = False Then
            ' This whole block is skipped when the key is absent, and the group controls keep
            ' their current state.
            If Session("AllowGroupUpdate_Emp") = True Then
                txtEmployeeDefaultGroup.Enabled = True
                imgLstDefaultGroup.Enabled = True
            Else
                txtEmployeeDefaultGroup.Enabled = False
                imgLstDefaultGroup.Enabled = False
                ' Removing onclick stops the client-side click handler from being rendered on the
                ' disabled image button.
                imgLstDefaultGroup.Attributes.Remove("onclick")
            End If
        End If


    End Sub
    ''' <summary>
    ''' Stores the grid sort clause in Session and the record cap in fs_MaxRecords; "EmployeeID" and
    ''' Session("MaximumRecords") are the defaults passed to gf_GetSettings.
    ''' </summary>
    Private Sub fp_GetEmployeeSettings()
        Session("fs_EmpOrderBy") = "ORDER BY " & gf_GetSettings(Session("cnGlobal"), "EMP_GRID_SORTFLD", "EmployeeID", True, Session("gs_UserID").ToUpper)
        fs_MaxRecords = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"), False, "")

    End Sub
    Private Sub fp_GetEmployeeCustomLabel()
        Dim SQL As String
        Dim vw_CustomLabelCmd As OleDbCommand
        Dim vw_CustomLabelReader As OleDbDataReader = Nothing

        ' Defaults are stored before the query, so a missing row, a null caption or a failed query
        ' leaves these captions in place.
        Session("gs_Employee_CusLabels_1") = "Custom 1"
        Session("gs_Employee_CusLabels_2") = "Custom 2"
        Session("gs_Employee_CusLabels_3") = "Custom 3"
        Session("gs_Employee_CusLabels_4") = "Custom 4"
        Session("gs_Employee_CusLabels_5") = "Custom 5"
        Session("gs_Employee_CusLabels_6") = "Ded Amt 1"
        Session("gs_Employee_CusLabels_7") = "Ded Amt 2"
        Session("gs_Employee_CusLabels_8") = "Custom Hours 1"
        Session("gs_Employee_CusLabels_9") = "Custom Hours 2"
        Session("gs_Employee_CusLabels_10") = "State"
        Session("gs_Employee_CusLabels_11") = "Zip"
        Session("gs_Employee_CusLabels_12") = "Pension"
        Session("gs_Employee_CusLabels_13") = "SSN"
        Session("ProOther1Type") = ""
        Session("ProOther2Type") = ""
        Session("ProOther3Type") = ""
        Session("ProOther4Type") = ""
        Session("ProOther5Type") = ""

        ' Only rows for the Employee table are read, and only captions and types are used;
        ' cFieldMask is selected but not read below.
        SQL = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel WHERE cTableName = 'Employee'"
        vw_CustomLabelCmd = New OleDbCommand(SQL, Session("cnGlobal"))

        Try
            vw_CustomLabelReader = vw_CustomLabelCmd.ExecuteReader
            While vw_CustomLabelReader.Read

                ' Field names are compared in upper case, so their case in the table does not
                ' matter; unlisted names are ignored, and for a repeated name the last row wins.
                Select Case CStr(vw_CustomLabelReader.Item("cFieldName")).ToUpper
                    Case "OTHER1"
                        If IsDBNull(vw_CustomLabelReader.Item("cFieldCaption")) = False Then
                            Session("gs_Employee_CusLabels_1") = vw_CustomLabelReader.Item("cFieldCaption")
                        End If
                        ' Appending "" turns a null cFieldType into an empty string; only the five
                        ' OTHER fields record a type.
                        Session("ProOther1Type") = vw_CustomLabelReader.Item("cFieldType") & ""

                    Case "OTHER2"
                        If IsDBNull(vw_CustomLabelReader.Item("cFieldCaption")) = False Then
                            Session("gs_Employee_CusLabels_2") = vw_CustomLabelReader.Item("cFieldCaption")
                        End If
                        Session("ProOther2Type") = vw_CustomLabelReader.Item("cFieldType") & ""

                    Case "OTHER3"
                        If IsDBNull(vw_CustomLabelReader.Item("cFieldCaption")) = False Then
                            Session("gs_Employee_CusLabels_3") = vw_CustomLabelReader.Item("cFieldCaption")
                        End If
                        Session("ProOther3Type") = vw_CustomLabelReader.Item("cFieldType") & ""

                    Case "OTHER4"
                        If IsDBNull(vw_CustomLabelReader.Item("cFieldCaption")) = False Then
                            Session("gs_Employee_CusLabels_4") = vw_CustomLabelReader.Item("cFieldCaption")
                        End If
                        Session("ProOther4Type") = vw_CustomLabelReader.Item("cFieldType") & ""

                    Case "OTHER5"
                        If IsDBNull(vw_CustomLabelReader.Item("cFieldCaption")) = False Then
                            Session("gs_Employee_CusLabels_5") = vw_CustomLabelReader.Item("cFieldCaption")
                        End If
                        Session("ProOther5Type") = vw_CustomLabelReader.Item("cFieldType") & ""

                    Case "DEDUCT1AMT"
                        If IsDBNull(vw_CustomLabelReader.Item("cFieldCaption")) = False Then
                            Session("gs_Employee_CusLabels_6") = vw_CustomLabelReader.Item("cFieldCaption")
                        End If
                    Case "DEDUCT2AMT"
                        If IsDBNull(vw_CustomLabelReader.Item("cFieldCaption")) = False Then
                            Session("gs_Employee_CusLabels_7") = vw_CustomLabelReader.Item("cFieldCaption")
                        End If
                    Case "OTHERHRS1"
                        If IsDBNull(vw_CustomLabelReader.Item("cFieldCaption")) = False Then
                            Session("gs_Employee_CusLabels_8") = vw_CustomLabelReader.Item("cFieldCaption")
                        End If
                    Case "OTHERHRS2"
                        If IsDBNull(vw_CustomLabelReader.Item("cFieldCaption")) = False Then
                            Session("gs_Employee_CusLabels_9") = vw_CustomLabelReader.Item("cFieldCaption")
                        End If
                    Case "STATE LABEL"
                        If IsDBNull(vw_CustomLabelReader.Item("cFieldCaption")) = False Then
                            Session("gs_Employee_CusLabels_10") = vw_CustomLabelReader.Item("cFieldCaption")
                        End If
                    Case "ZIP LABEL"
                        If IsDBNull(vw_CustomLabelReader.Item("cFieldCaption")) = False Then
                            Session("gs_Employee_CusLabels_11") = vw_CustomLabelReader.Item("cFieldCaption")
                        End If
                    Case "PENSIONPERC"
                        If IsDBNull(vw_CustomLabelReader.Item("cFieldCaption")) = False Then
                            Session("gs_Employee_CusLabels_12") = vw_CustomLabelReader.Item("cFieldCaption")
                        End If
                    Case "SSN LABEL"
                        If IsDBNull(vw_CustomLabelReader.Item("cFieldCaption")) = False Then
                            Session("gs_Employee_CusLabels_13") = vw_CustomLabelReader.Item("cFieldCaption")
                        End If

                End Select


            End While


        Catch ex As Exception
        Finally
            ' Any error while reading is swallowed, so rows already read keep their captions and
            ' the rest keep defaults; the reader is closed and the command disposed either way.
            If vw_CustomLabelReader IsNot Nothing Then
                vw_CustomLabelReader.Close()
            End If
            vw_CustomLabelReader = Nothing
            vw_CustomLabelCmd.Dispose()
            vw_CustomLabelCmd = Nothing
            SQL = Nothing


        End Try

        ' gs_Employee_CusLabels_0 is not set in this method; when it is absent or empty, lblEmpID
        ' keeps its own text. Each label below changes only for a non-empty caption, so an empty
        ' caption stored in the table leaves the control as it was.
        If Session("gs_Employee_CusLabels_0") & "" <> "" Then
            lblEmpID.Text = Session("gs_Employee_CusLabels_0") & " ID:"

        End If
        If Session("gs_Employee_CusLabels_1") & "" <> "" Then
            lblEmpOther1.Text = Session("gs_Employee_CusLabels_1") & ":"

        End If
        If Session("gs_Employee_CusLabels_2") & "" <> "" Then
            lblEmpOther2.Text = Session("gs_Employee_CusLabels_2") & ":"

        End If
        If Session("gs_Employee_CusLabels_3") & "" <> "" Then
            lblEmpOther3.Text = Session("gs_Employee_CusLabels_3") & ":"

        End If
        If Session("gs_Employee_CusLabels_4") & "" <> "" Then
            lblEmpOther4.Text = Session("gs_Employee_CusLabels_4") & ":"

        End If
        If Session("gs_Employee_CusLabels_5") & "" <> "" Then
            lblEmpOther5.Text = Session("gs_Employee_CusLabels_5") & ":"

        End If
        If Session("gs_Employee_CusLabels_6") & "" <> "" Then
            lblEmpDedAmt1.Text = Session("gs_Employee_CusLabels_6") & ":"
        End If
        If Session("gs_Employee_CusLabels_7") & "" <> "" Then
            lblEmpDedAmt2.Text = Session("gs_Employee_CusLabels_7") & ":"
        End If
        If Session("gs_Employee_CusLabels_8") & "" <> "" Then
            lblEmpOtherHour1.Text = Session("gs_Employee_CusLabels_8") & ":"
        End If
        If Session("gs_Employee_CusLabels_9") & "" <> "" Then
            lblEmpOtherHour2.Text = Session("gs_Employee_CusLabels_9") & ":"
        End If
        If Session("gs_Employee_CusLabels_10") & "" <> "" Then
            lblEmpState.Text = Session("gs_Employee_CusLabels_10") & ":"
        End If
        If Session("gs_Employee_CusLabels_11") & "" <> "" Then
            lblEmpZip.Text = Session("gs_Employee_CusLabels_11") & ":"
        End If
        If Session("gs_Employee_CusLabels_12") & "" <> "" Then
            lblEmpPension.Text = Session("gs_Employee_CusLabels_12") & ":"
        End If
        If Session("gs_Employee_CusLabels_13") & "" <> "" Then
            lblEmpSS.Text = Session("gs_Employee_CusLabels_13") & ":"
        End If
        ' These currency labels are set whatever the SSN caption is.
        Label54.Text = "Amount " + gs_decCurrSym
        Label58.Text = "Margin " + gs_decCurrSym


    End Sub
    ''' <summary>
    ''' Sets visibility of the attach-file and record-navigation controls from the edit mode, then
    ''' re-applies Clone and Group enabling from Session.
    ''' </summary>
    Private Sub fp_HideShowControls()
        If Session("EmpMode") = "Edit" Then
            ' These controls show only when EmpMode is "Edit"; any other value, or none, hides
            ' them.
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

        ' These assignments replace what fp_ImplementEmployeeSecurity set for Clone and Group, so
        ' whichever method runs last decides whether Clone also needs company-wide permission.
        cmdClone.Enabled = Session("AllowAddNew_Emp")
        lnkClone.Enabled = Session("AllowAddNew_Emp")

        'Group
        cmdGroup.Enabled = Session("AllowGroupToUse_Emp")
        lnkGroup.Enabled = Session("AllowGroupToUse_Emp")

        ' UCase makes the match ignore case; for any other user chkWebUser is left as it was, not
        ' disabled.
        Select Case UCase(Session("gs_UserID"))
            Case "SUPERVISOR"
                chkWebUser.Enabled = True
        End Select


    End Sub
End Class
