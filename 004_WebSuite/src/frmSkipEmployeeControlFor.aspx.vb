' Lets a user view and change, per selected employee, a set of screen-level flags shown as check
' boxes in the pnlMiddle panel, storing each through DL_ProjectControl on the session's shared
' OleDb connection. The first page load checks the session, loads this screen's security rights
' into session flags, reads each box's stored value and swaps custom screen names into the box
' captions. Saving reuses those session flags, so the rights stay as they were loaded on that
' first request. Both buttons and their matching links run the same save and close logic.
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Partial Class Project_frmSkipEmployeeControlFor
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Created anew by the read and save methods before each pass over the check boxes.
    ''' </summary>
    Dim obj As BQWebSuite_ProjectControl.DL_ProjectControl
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' The injected script resubmits the opener's first form so the parent page refreshes, then
        ' closes this popup; the script's try/catch ignores a missing opener.
        Me.MaintainScrollPositionOnPostBack = False
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmSkipEmployeeControlFor), "Close Window", "<script language=Javascript> try{ window.opener.document.forms[0].submit(); window.close(); }catch(e){} </script>")
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID no longer matches the live session ID is treated as expired,
        ' and Response.End stops the request before anything else runs.
        If Session("ID") <> Session.SessionID Then
            mdlGProc.gp_DisplaySessionTimeOutMessage()
            Response.Write(mdlGProc.gs_SessionExpireMessage)
            Response.End()
        End If

        ' On postbacks the boxes keep the user's posted state rather than being reloaded from
        ' storage; the security flags read here are the ones the save handler checks later.
        If Page.IsPostBack = False Then
            fp_GetSecurity(Session.Item("gs_UserID").ToString)
            fp_ReadForSecurityTab()
            fp_AssignCustomLabels()
        End If

    End Sub
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        Dim ErrFound As Boolean = False

        If Session("AllowUpdate_Sec") = False Then
            Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('You don\'t have permissions to Update these settings.'); </script>")
            Exit Sub
        End If

        ' A user who is not SUPERVISOR and has the self-only restriction may save only when the
        ' selected employee ID matches their own user ID, compared without regard to case.
        If CStr((Session.Item("gs_UserID")).ToString.ToUpper) <> "SUPERVISOR" And Session("AllowForSelfOnly_Sec") = True Then
            If Session("ProjIdSelecte") IsNot Nothing Then
                If CStr((Session.Item("gs_UserID")).ToString.ToUpper) <> CStr(Session("ProjIdSelecte").ToString.ToUpper) Then
                    Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('You don\'t have permissions to Update setting for other Employees.'); </script>")
                    Exit Sub
                End If
            Else
                Page.ClientScript.RegisterStartupScript(Me.Page.GetType(), "Alert1Message", "<script language=Javascript>alert('Please select an employee first.'); </script>")
                Exit Sub
            End If
        End If

        Try
            Dim obj1 As Control = FindControl("pnlMiddle")
            Dim ctrNext As Control
            obj = New BQWebSuite_ProjectControl.DL_ProjectControl


            ' Only direct children of pnlMiddle are visited, so a check box nested inside another
            ' container in the panel is skipped.
            For Each ctrNext In obj1.Controls
                If TypeOf (ctrNext) Is CheckBox Then
                    If ctrNext Is Nothing Then
                    Else
                        Dim Ar() As String
                        ' Ar(0) is the group ID and Ar(1) is the lite ID; a SkinID without a comma
                        ' makes Ar(1) throw, which the catch below reports as an unsaved setting.
                        Ar = (CType(ctrNext, CheckBox).SkinID.ToString.Split((","))) 'This is how Group ID and Lite ID are saved
                        If Session("ProjIdSelecte") IsNot Nothing AndAlso Session("ProjIdSelecte") <> "" Then
                            ' A checked box is stored as 0 and an unchecked box as 1; any call
                            ' that returns False marks the whole save as having errors, but the
                            ' loop still continues.
                            If Not obj.fp_SetSpecificSecurity(CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), Ar(0), Ar(1), CShort(If(CType(ctrNext, CheckBox).Checked = True, 0, 1)), Session("ProjIdSelecte").ToString) Then
                                ErrFound = True
                            End If
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            ErrFound = True
        Finally
            If ErrFound = True Then
                Alert.Show("Some of your settings were not saved because of an error.", "alert")
            Else
                Alert.Show("Data saved successfully.", "alert")
            End If
        End Try
    End Sub
    Sub fp_ReadForSecurityTab()
        Try
            Dim obj1 As Control = FindControl("pnlMiddle")
            Dim ctrNext As Control
            obj = New BQWebSuite_ProjectControl.DL_ProjectControl


            For Each ctrNext In obj1.Controls
                If TypeOf (ctrNext) Is CheckBox Then
                    If ctrNext Is Nothing Then
                    Else
                        Dim Ar() As String
                        Ar = (CType(ctrNext, CheckBox).SkinID.ToString.Split((","))) 'This is how Group ID and Lite ID are saved

                        ' With no employee selected, every box keeps the state it has in the page
                        ' markup.
                        If Session("ProjIdSelecte") IsNot Nothing AndAlso Session("ProjIdSelecte") <> "" Then
                            ' The box is ticked when the lookup with value 1 returns True for this
                            ' group and lite ID pair.
                            If obj.fp_GetSpecificSecurity(CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), Ar(0), Ar(1), 1, Session("ProjIdSelecte").ToString) Then
                                CType(ctrNext, CheckBox).Checked = True
                            Else
                                CType(ctrNext, CheckBox).Checked = False
                            End If
                        End If
                    End If
                End If

            Next
        Catch ex As Exception
            Alert.Show("The settings could not be loaded.", "alert")
            ' Saving is turned off so that boxes that failed to load cannot be written back.
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        End Try


    End Sub

    Private Sub fp_AssignCustomLabels()

        ' Appending "" turns a missing session value into an empty string, so that caption keeps
        ' its default wording.
        If Session("gs_Project_CusLabels_0") & "" <> "" Then
            chkProjectScreen.Text = chkProjectScreen.Text.Replace("Project", Session("gs_Project_CusLabels_0"))
        End If

        If Session("Activity_CustomLabel") & "" <> "" Then
            chkActivityScreen.Text = chkActivityScreen.Text.Replace("Activity", Session("Activity_CustomLabel"))
        End If

        If Session("EC_CustomLabel") & "" <> "" Then
            chkExpenseScreen.Text = chkExpenseScreen.Text.Replace("Expense", Session("EC_CustomLabel"))
        End If


        If Session("ELCustomLabel") & "" <> "" Then
            ' Only "Expense Log" in the expense log caption is replaced here; the "Expense"
            ' replacement above applies to a different check box.
            chkExpenseLogScreen.Text = chkExpenseLogScreen.Text.Replace("Expense Log", Session("ELCustomLabel"))
        End If

        If Session("Client_CustomLabel") & "" <> "" Then
            chkClientScreen.Text = chkClientScreen.Text.Replace("Client", Session("Client_CustomLabel"))
        End If

        If Session("Budget_CustomLabel") & "" <> "" Then
            chkBudgetScreen.Text = chkBudgetScreen.Text.Replace("Budget", Session("Budget_CustomLabel"))
        End If

        If Session("PurchaseOrder_CustomLabel") & "" <> "" Then
            chkPurchaseOrder.Text = chkPurchaseOrder.Text.Replace("Purchase Order", Session("PurchaseOrder_CustomLabel"))
        End If

        If Session("TECustomLabel") & "" <> "" Then
            chkTimeEntryScreen.Text = chkTimeEntryScreen.Text.Replace("Time Entry", Session("TECustomLabel"))
        End If

    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        cmdHelp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../WebSuiteHelp/enable_employee_control_for_screens.htm');")
        lnkHelp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../WebSuiteHelp/enable_employee_control_for_screens.htm');")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Me.MaintainScrollPositionOnPostBack = False
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmSkipEmployeeControlFor), "Close Window", "<script language=Javascript> try{ window.opener.document.forms[0].submit(); window.close(); }catch(e){} </script>")
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ' The save handler does not use sender or e, so passing Nothing is enough.
        cmdSave_Click(Nothing, Nothing)
    End Sub

    Private Sub fp_GetSecurity(ByVal UID As String)
        Dim ArIndex As Short
        ' Holds six flags (indexes 0 to 5), each defaulting to 1 (allowed), so any position the
        ' settings string leaves out stays allowed.
        Dim Ar(5) As Byte
        Dim Xar As String
        Dim ctr As Short

        'Initialize Array
        For ctr = 0 To Ar.Length - 1
            Ar(ctr) = "1"
        Next

        Session.Item("AllowRead_Sec") = True
        Session.Item("AllowUpdate_Sec") = True
        Session.Item("AllowForSelfOnly_Sec") = True
        Try
            ' SUPERVISOR, or a system with security turned off, keeps the permissive defaults set
            ' above.
            If Session.Item("gb_SecurityOn") = True And CStr((Session.Item("gs_UserID")).ToString.ToUpper) <> "SUPERVISOR" Then
                Xar = mdlGProc.gf_GetSecuritySettings(28, UID, Session.Item("cnGlobal"), True, False)

                'Most of the cases Securities are apended with a catch all Admin Code.
                'In a few cases, grant everything is applied on the individual record level
                'In these cases, the above function will not return the required result
                'We will need to Sanitize the required result by ourselves

                'Clean the String
                Xar = Xar.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                If Left(Xar, 1) = "|" Then
                    ' This drops both the first and the last character, which assumes the string
                    ' is also closed by "|": "|1|0|1|" becomes "1|0|1".
                    Xar = Mid(Xar, 2, Xar.Length - 2)
                End If

                ' Stepping by 2 reads only the flag digits between the separators; for "1|0|1",
                ' positions 0, 2 and 4 give Ar(0)=1, Ar(1)=0, Ar(2)=1.
                For ctr = 0 To Len(Trim(Xar)) - 1 Step 2
                    Try
                        ' Each slot is first reset to 1, so a character that cannot be converted
                        ' to Byte leaves the flag allowed; index errors past Ar(5) are swallowed.
                        Ar(ArIndex) = "1"
                    Catch : End Try
                    Try
                        Ar(ArIndex) = Xar.Substring(CType(ctr, Integer), 1)
                    Catch : End Try
                    ArIndex += 1
                Next

                ' Flag 0 controls read access, flag 1 controls update, and flag 4 controls the
                ' self-only restriction; flags 2, 3 and 5 are not used by this page.
                If Ar(0) = 0 Then
                    Session.Item("AllowRead_Sec") = False
                End If

                If Session("AllowRead_Sec") = False Then
                    Me.MaintainScrollPositionOnPostBack = False
                    Response.Write(mdlGProc.gs_SecurityPermissionMessage)
                    ' Response.End raises ThreadAbortException, which the catch below lets pass
                    ' without writing the message a second time.
                    Response.End()
                End If

                If Ar(1) = 0 Then
                    Session.Item("AllowUpdate_Sec") = False
                End If

                If Ar(4) = 0 Then
                    Session.Item("AllowForSelfOnly_Sec") = False
                End If

            End If

        Catch ex As Exception
            ' Any other failure leaves no read or update rights and keeps the self-only
            ' restriction on.
            Session.Item("AllowRead_Sec") = False
            Session.Item("AllowUpdate_Sec") = False
            Session.Item("AllowForSelfOnly_Sec") = True
            If Not TypeOf ex Is System.Threading.ThreadAbortException Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(mdlGProc.gs_SecurityPermissionMessage)
                Response.End()
            End If
        End Try

    End Sub


End Class
