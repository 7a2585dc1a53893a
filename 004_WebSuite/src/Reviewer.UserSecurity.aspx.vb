' Code-behind for the Reviewer page that wires the list-picker popups and loads the current user's
' time card, project and expense log permissions into Session and ViewState. fp_setListAttributes
' reads the view-by choice and the filter checkbox, then attaches window.open script to the From
' and To image buttons. Both security loaders follow one pattern. They set every flag to its
' default and return early for the SUPERVISOR user. Otherwise they fetch a pipe-delimited string
' through gf_GetSecuritySettings, parse it into a byte array of one-character values and, when
' gb_SecurityOn is True, clear each flag whose slot holds 0. They depend on cnGlobal, gs_UserID,
' gb_SecurityOn and the MainSecurity_* entries already being in Session.
Imports System
Imports System.Data.OleDb
Imports WebSuite.mdlGlobals
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class Reviewer
    Inherits System.Web.UI.Page

#Region "Page Events"

#Region "Set List Attributes"

    ''' <summary>
    ''' Rebuilds the onclick script of both picker images on each call. The case labels are built
    ''' from the session's custom labels, so a combo entry matches only if its text equals the label
    ''' built here. If no case matches, the handlers keep whatever they had before.
    ''' </summary>
    Private Sub fp_setListAttributes()

        'set list form attributes


        blnFilter = chkFilters.Checked

        ' For example, if gs_Employee_CusLabels_0 holds "Employee", the second case matches the
        ' item text "Employees Only".
        Select Case cmbViewBy.SelectedItem.Text
            Case "All " & Session("gs_Employee_CusLabels_0") & "s and " & Session("VNDRCustonLabel") & "s", "Approved By"
                ' The first case matches on item text, but this test reads cmbViewBy.Text, the
                ' selected value. ShowSupervisor=True is appended only when that value is
                ' "Approved By".
                If cmbViewBy.Text <> "Approved By" Then
                    ' reqtextbxName tells the popup which textbox to fill. blnFilter is
                    ' concatenated as "True" or "False". Because every window is named List_Form,
                    ' repeated clicks reuse one browser window.
                    imgListFrom.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtFrom&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
                    imgListTo.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtTo&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
                Else
                    imgListFrom.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtFrom&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "&ShowSupervisor=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
                    imgListTo.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtTo&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "&ShowSupervisor=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
                End If
            ' Single-type views send txtBx=1. This case sends ReqObj=0, the vendor case 2 and the
            ' project case 1.
            Case Session("gs_Employee_CusLabels_0") & "s Only"
                imgListFrom.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtFrom&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
                imgListTo.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtTo&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            Case Session("VNDRCustonLabel") & "s Only"
                imgListFrom.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=2&reqtextbxName=txtFrom&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
                imgListTo.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=2&reqtextbxName=txtTo&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            Case Session("gs_Project_CusLabels_0") & "s"
                ' Only the project view passes the managed-projects permission, read from
                ' ViewState giViewTEndExpForProjsImanage.
                imgListFrom.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtFrom&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "&pAllowViewTEExpOfProjsIManage=" & ViewState("giViewTEndExpForProjsImanage") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
                imgListTo.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtTo&flts=" & blnFilter & "&giAllowViewManagedOnlyRevwr=" & ViewState("giAllowViewManagedOnlyRevwr") & "&pAllowViewTEExpOfProjsIManage=" & ViewState("giViewTEndExpForProjsImanage") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        End Select
    End Sub

#End Region

#Region "Session Variables"

#Region "Get Time Card User Security Object"
    ''' <summary>
    ''' Resets the time card flags to granted, then clears them from security category 8. Afterwards
    ''' it may clear gi_AllowProjectControl from category 31. Session flags carry the time card
    ''' rights, and ViewState entries carry column visibility for this page only.
    ''' </summary>
    Private Sub fp_GetTimeCardUserSecurity(ByVal UID As String)

        Dim dim_i As Short
        Dim ai_SecurityCounter As Short
        ' An upper bound of 31 gives 32 slots, indexed 0 to 31. The project array has 5 slots.
        Dim arr_Security_settings(31) As Byte
        Dim arr_Project_settings(4) As Byte
        Dim ls_Security As String


        'initialize all the permissions....
        Session("giAllowToUseTC") = True
        Session("giTEAllowUpdate") = True
        Session("giTEAllowDelete") = True
        Session("giTEAllowAddNew") = True
        Session("giTERUDNUrTEs") = True
        Session("giAllowToApproveTEs") = True
        Session("giAllowBN_NB") = True
        Session("giTEAllowPrint") = True
        Session("giTEAdjustDateBeyondSystemSettings") = True
        Session("gi_TEAllowBilledEdit") = True
        Session("giTEAllowMemo") = True
        Session("gi_TEShowBill_CostRates") = True
        ' This is the one time card default that starts False, because its slot hides rather than
        ' grants.
        Me.ViewState.Item("gi_TEHideCostRates") = False
        Session("gi_TEAllowPostedEdit") = True
        Session("gi_TEAllowDescriptionEdit") = True
        Session("gi_TEAllow_RUD_EmpMNGR") = True
        Session("gi_TEAllow_OT") = True
        Session("giTEAccesTopEval") = True
        Session("gi_TEAllowApproveOwnTime") = True
        Session("TEAllowRead") = True

        'viewstate variables
        Me.ViewState.Item("gi_TEShowWUD") = True
        Me.ViewState.Item("gi_TEShowClassification") = True
        ' Holds three string flags, one per Other1, Other2 and Other3 field, compared as text
        ' rather than Boolean.
        Me.ViewState.Item("gi_TEAllowAccessToOther1Other2Other3") = New String() {"True", "True", "True"}




        'check if super visor then give access to every thing
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            Exit Sub
        End If

        'loop into the array and set all the values to one
        'for user time card security
        For ai_SecurityCounter = 0 To arr_Security_settings.Length - 1
            ' The string "1" converts to Byte 1. Every slot starts granted, so any right missing
            ' from the stored string stays granted.
            arr_Security_settings(ai_SecurityCounter) = "1"
        Next


        'get time card user permissions
        'and use  it to turnoff values in above array
        ls_Security = gf_GetSecuritySettings(8, UID, Session("cnGlobal"), True, False)


        ' Empty entries become 1. One pass replaces only non-overlapping pairs, so "||||" becomes
        ' "|1||1|" after the first pass and "|1|1|1|" after the second. Runs of more empties need
        ' further passes.
        ls_Security = ls_Security.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        If Left(ls_Security, 1) = "|" Then
            ' Drops the first and last characters. For example, "|1|0|1|" (length 7) becomes
            ' Mid(2, 5) = "1|0|1".
            ls_Security = Mid$(ls_Security, 2, ls_Security.Length - 2)
        End If
        ' Reads every second character, so each value must be exactly one character. With "1|0|1",
        ' positions 0, 2 and 4 fill slots 0, 1 and 2 with 1, 0 and 1.
        For ai_SecurityCounter = 0 To Len(Trim(ls_Security)) - 1 Step 2
            Try
                ' Re-grants the slot first, so a value that fails conversion leaves it at 1.
                ' Entries past slot 31 throw, and the empty Catch drops them.
                arr_Security_settings(dim_i) = "1"
            Catch
            End Try
            Try
                ' "0" converts to 0. A non-digit character throws and is swallowed.
                arr_Security_settings(dim_i) = ls_Security.Substring(ai_SecurityCounter, 1)
            Catch
            End Try
            dim_i += 1
        Next
        ' With security off, every time card flag keeps its granted default.
        If Session("gb_SecurityOn") = True Then
            ''check security rigth by rigth
            If arr_Security_settings(0) = 0 Then Session("giAllowToUseTC") = False
            ' Slots 5, 8, 11, 20, 22, 24, 25 and 31 are never read here, so their stored values
            ' have no effect on the time card flags.
            If arr_Security_settings(1) = 0 Then Session("giTEAllowUpdate") = False
            If arr_Security_settings(2) = 0 Then Session("giTEAllowDelete") = False
            If arr_Security_settings(3) = 0 Then Session("giTEAllowAddNew") = False
            If arr_Security_settings(4) = 0 Then Session("giTERUDNUrTEs") = False
            If arr_Security_settings(6) = 0 Then Session("giAllowToApproveTEs") = False
            If arr_Security_settings(7) = 0 Then Session("giAllowBN_NB") = False
            If arr_Security_settings(9) = 0 Then Session("giTEAccesTopEval") = False
            If arr_Security_settings(10) = 0 Then Session("giTEAllowPrint") = False
            If arr_Security_settings(12) = 0 Then Session("giTEAdjustDateBeyondSystemSettings") = False
            If arr_Security_settings(13) = 0 Then Session("gi_TEAllowBilledEdit") = False
            If arr_Security_settings(14) = 0 Then Session("giTEAllowMemo") = False
            If arr_Security_settings(15) = 0 Then Session("gi_TEShowBill_CostRates") = False
            If arr_Security_settings(16) = 0 Then Session("gi_TEAllowPostedEdit") = False
            If arr_Security_settings(17) = 0 Then Session("gi_TEAllowDescriptionEdit") = False
            If arr_Security_settings(18) = 0 Then Session("gi_TEAllow_RUD_EmpMNGR") = False
            If arr_Security_settings(19) = 0 Then Session("gi_TEAllow_OT") = False
            If arr_Security_settings(21) = 0 Then Session("gi_TEAllowApproveOwnTime") = False

            'viewstate variables
            If arr_Security_settings(23) = 0 Then Me.ViewState.Item("gi_TEShowWUD") = False
            ' This slot is inverted: a stored 1 hides cost rates, and 0 leaves them shown.
            If arr_Security_settings(26) = 1 Then Me.ViewState.Item("gi_TEHideCostRates") = True 'security level equal to 1 is checked
            If arr_Security_settings(27) = 0 Then Me.ViewState.Item("gi_TEShowClassification") = False
            ' Modifies the string array stored in ViewState in place through late binding.
            If arr_Security_settings(28) = 0 Then Me.ViewState.Item("gi_TEAllowAccessToOther1Other2Other3")(0) = "False"
            If arr_Security_settings(29) = 0 Then Me.ViewState.Item("gi_TEAllowAccessToOther1Other2Other3")(1) = "False"
            If arr_Security_settings(30) = 0 Then Me.ViewState.Item("gi_TEAllowAccessToOther1Other2Other3")(2) = "False"

            'added to use module 
            If Session("giAllowToUseTC") = False Or Session("MainSecurity_TC") = False Then
                Session("TEAllowRead") = False
            End If
        End If

        'get project user security 
        'loop into the array and set all the values to one
        For ai_SecurityCounter = 0 To arr_Project_settings.Length - 1
            arr_Project_settings(ai_SecurityCounter) = "1"
        Next
        'get project permissions
        'and use  it to turnoff values in above array
        ls_Security = gf_GetSecuritySettings(31, UID, Session("cnGlobal"), True, False)


        ' The same normalization and trimming as the time card string.
        ls_Security = ls_Security.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        If Left(ls_Security, 1) = "|" Then
            ls_Security = Mid$(ls_Security, 2, ls_Security.Length - 2)
        End If
        ' dim_i still holds the count from the time card loop. Without this reset, project values
        ' would go to indexes past 4, and the swallowed exceptions would leave both slots at 1.
        dim_i = 0

        For ai_SecurityCounter = 0 To Len(Trim(ls_Security)) - 1 Step 2
            Try
                arr_Project_settings(dim_i) = "1"
            Catch
            End Try
            Try
                arr_Project_settings(dim_i) = ls_Security.Substring(ai_SecurityCounter, 1)
            Catch
            End Try
            dim_i += 1
        Next

        ' A 0 in either slot clears project control. This runs whether or not gb_SecurityOn is
        ' set, and it never sets the flag to True, so a grant depends on the value already in
        ' Session.
        If arr_Project_settings(0) = 0 Then Session("gi_AllowProjectControl") = False
        If arr_Project_settings(1) = 0 Then Session("gi_AllowProjectControl") = False

    End Sub
#End Region

#Region "Get Expense Log User Security Object"
    ''' <summary>
    ''' Resets the expense log flags, then clears them from security category 10 using the same
    ''' parse as the time card loader. Slot meanings differ by category; for example, slot 23
    ''' controls markup here but the WUD column for time cards.
    ''' </summary>
    Private Function fp_GetExpenseLogUserSecurity(ByVal UID As String) As Boolean
        Dim dim_i As Short
        Dim ai_SecurityCounter As Short
        Dim arr_settings(31) As Byte
        Dim ls_Security As String

        'initialize all the permissions....
        Session("giAllowToUseEL") = True
        Session("giELAllowUpdate") = True
        Session("giELAllowDelete") = True
        Session("giELReadAllEmpData") = True
        Session("giELAccesTopEval") = True
        Session("giELAllowPrint") = True
        Session("giELAccesBillCol") = True
        Session("giELAllowRemb") = True
        Session("giELAllowMarkPaid") = True
        Session("giELAllowPost") = True
        Session("giELAllowMemo") = True
        Session("gi_ELAllowBilledEdit") = True
        Session("gi_ELAllowPostedEdit") = True
        Session("giELAllowAddNew") = True
        ' Adjust date and post-when-manager start False, unlike the other expense log rights. Only
        ' the supervisor or an explicit stored value turns them on.
        Session("giELAllowAdjustDate") = False
        Session("giELPostWhenEmpIsMgr") = False
        Session("gi_ELAllowDescriptionEdit") = True
        Session("gi_ELAllow_RUD_EmpMNGR") = True
        Session("gi_ELAllowApproveOwnTime") = True
        Session("ELAllowRead") = True

        'view state variables
        Me.ViewState.Item("gi_ELShowClassification") = True
        Me.ViewState.Item("gi_ELShowMarkup") = True
        Me.ViewState.Item("gi_ELShowChargeAmount") = True
        Me.ViewState.Item("gi_ELShowCostAmount") = True
        Me.ViewState.Item("gi_ELShowCost") = True
        Me.ViewState.Item("gi_ELAllowAccessToOther1Other2Other3") = New String() {"True", "True", "True"}

        'check if super visor then give access to every thing
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            ' The supervisor keeps the defaults and is also granted giELAllowAdjustDate and
            ' giELPostWhenEmpIsMgr.
            Session("giELAllowAdjustDate") = True
            Session("giELPostWhenEmpIsMgr") = True
            Exit Function
        End If

        'loop into the array and set all the values to one
        'for user security
        For ai_SecurityCounter = 0 To arr_settings.Length - 1
            ' Each slot starts at 1, so rights missing from the stored string stay granted.
            arr_settings(ai_SecurityCounter) = "1"
        Next

        'get user permissions
        'and use  it to turnoff values in above array
        ls_Security = gf_GetSecuritySettings(10, UID, Session("cnGlobal"), True, False)


        ls_Security = ls_Security.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' As in the time card parse, a leading pipe is removed along with the last character.
        If Left(ls_Security, 1) = "|" Then
            ls_Security = Mid$(ls_Security, 2, ls_Security.Length - 2)
        End If
        ' dim_i is a fresh local and starts at 0. Values past slot 31 and non-digit characters are
        ' swallowed by the empty Catch blocks.
        For ai_SecurityCounter = 0 To Len(Trim(ls_Security)) - 1 Step 2
            Try
                arr_settings(dim_i) = "1"
            Catch ex As Exception

            End Try
            Try
                arr_settings(dim_i) = ls_Security.Substring(ai_SecurityCounter, 1)
            Catch ex As Exception

            End Try
            dim_i += 1
        Next
        ' With security off, the defaults stand, so adjust date and post-when-manager stay False.
        If Session("gb_SecurityOn") = True Then

            'check security right by right
            If arr_settings(0) = 0 Then Session("giAllowToUseEL") = False
            If arr_settings(1) = 0 Then Session("giELAllowUpdate") = False
            If arr_settings(2) = 0 Then Session("giELAllowDelete") = False
            If arr_settings(3) = 0 Then Session("giELAllowAddNew") = False
            If arr_settings(4) = 0 Then Session("giELReadAllEmpData") = False
            ' Unlike the other slots, this one is assigned both ways, so the stored value replaces
            ' the default either way.
            Session("giELPostWhenEmpIsMgr") = (arr_settings(5) <> 0)
            If arr_settings(6) = 0 Then Session("giELAllowPost") = False
            If arr_settings(7) = 0 Then Session("giELAccesBillCol") = False
            If arr_settings(9) = 0 Then Session("giELAllowRemb") = False
            If arr_settings(10) = 0 Then Session("giELAllowMarkPaid") = False
            If arr_settings(12) = 0 Then Session("giELAccesTopEval") = False
            ' Slot 13 is also assigned both ways. A missing or empty entry parses as 1 and so
            ' grants date adjustment.
            If arr_settings(13) = 0 Then
                Session("giELAllowAdjustDate") = False
            Else
                Session("giELAllowAdjustDate") = True
            End If
            If arr_settings(14) = 0 Then Session("gi_ELAllowBilledEdit") = False
            If arr_settings(15) = 0 Then Session("gi_ELAllowPostedEdit") = False
            If arr_settings(16) = 0 Then Session("giELAllowMemo") = False
            If arr_settings(17) = 0 Then Session("giELAllowPrint") = False
            If arr_settings(18) = 0 Then Session("gi_ELAllowDescriptionEdit") = False
            If arr_settings(19) = 0 Then Session("gi_ELAllow_RUD_EmpMNGR") = False
            If arr_settings(21) = 0 Then Session("gi_ELAllowApproveOwnTime") = False

            'viewstate variables
            If arr_settings(23) = 0 Then Me.ViewState.Item("gi_ELShowMarkup") = False
            ' Slots 8, 11, 20, 22 and 31 are never read here.
            If arr_settings(24) = 0 Then Me.ViewState.Item("gi_ELShowChargeAmount") = False
            If arr_settings(25) = 0 Then Me.ViewState.Item("gi_ELShowCostAmount") = False
            If arr_settings(26) = 0 Then Me.ViewState.Item("gi_ELShowCost") = False
            If arr_settings(27) = 0 Then Me.ViewState.Item("gi_ELShowClassification") = False
            If arr_settings(28) = 0 Then Me.ViewState.Item("gi_ELAllowAccessToOther1Other2Other3")(0) = "False"
            If arr_settings(29) = 0 Then Me.ViewState.Item("gi_ELAllowAccessToOther1Other2Other3")(1) = "False"
            If arr_settings(30) = 0 Then Me.ViewState.Item("gi_ELAllowAccessToOther1Other2Other3")(2) = "False"

            'added to use Module
            If Session("giAllowToUseEL") = False Or Session("MainSecurity_EL") = False Then
                Session("ELAllowRead") = False
            End If

        End If

    End Function
#End Region

#End Region


#End Region

#Region "Page Controls Declarations"

#End Region

End Class
