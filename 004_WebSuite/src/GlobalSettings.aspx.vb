' Serves a settings page that, on every request, first checks that the stored session ID matches
' the current session and that the user holds the system settings permission, otherwise writing a
' message and ending the response. Only on the first request does it fill the date, weekday and
' culture dropdowns and call the fp_ helpers with the user ID. It then shows or hides sections and
' links according to the session mode.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Partial Class GlobalSettings
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        txtpnl.Text = txtpnl.Text
    
        If Session("ID") <> Session.SessionID Then
            'Protects user from browsing from another users page. 
            'Forces users to login to view page 
            Me.MaintainScrollPositionOnPostBack = False
            ' Response.End stops the page here, so none of the later setup runs for a mismatched
            ' session.
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' With a missing flag the session value is Nothing, which compares equal to False, so the
        ' user is blocked too.
        If Session("MainSecurity_SYS_SETTINGS") = False Then
            'If user does not have permision for this page from main menu level. Redirect user 
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        gp_AddGlobalClientVar(Me.Page)

         If Not Page.IsPostBack Then
           
            gp_FillDateDropdowns(ddFDOYMonth, ddFDOYDay, ddFDOYYear, False)
            gp_FillDateDropdowns(ddLDOYMonth, ddLDOYDay, ddLDOYYear, False)

            Dim arrString() As String ' Fill Days of Week
            arrString = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames
            arrString = Array.ConvertAll(Of String, String)(arrString, AddressOf ConvertToUpperCase)

            ddDaysofWeek.DataSource = arrString
            ddDaysofWeek.DataBind()

           
            ' ToUpper makes the match case-insensitive, so "supervisor" also shows the link.
            If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                lnkRemoveDCAAPassword.Visible = True
            End If

            ' Security settings are read before they are applied, and both happen before values
            ' are bound.
            fp_GetSettingSecurity(Session("gs_UserID").ToString)
            fp_ImplementSettingSecurity()
            fp_ControlAttributes()
            fp_populateActivity()
            fp_BindControlsToPage()
            ddCulture.SelectedValue = System.Globalization.CultureInfo.CurrentCulture.Name

            gp_SetDDmonthDDdayLocation(ddFDOYMonth, ddFDOYDay)
            gp_SetDDmonthDDdayLocation(ddLDOYMonth, ddLDOYDay)
            fp_CustomLabel()
            If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
                divLocations.Visible = False
                divShowPatchUpdate.Visible = False
                ' The checkbox is hidden with CSS, so it stays in the rendered markup.
                chkPasswordRule.Style.Add("display", "none")
            Else
                 
                divLocations.Visible = True
                divShowPatchUpdate.Visible = True

                ' For example, "frmStartupOptions.aspx?x=1" becomes
                ' "frmStartupOptions.aspx?CalledFromGlobalSetting=True&OpenAs=Open&Mode=Open&DataProviderType=<provider>&x=1";
                ' without that marker the URL is unchanged.
                Session("strAdminPageSetting") = Session("strAdminPage").ToString.Replace("frmStartupOptions.aspx?", "frmStartupOptions.aspx?CalledFromGlobalSetting=True&OpenAs=Open&Mode=Open&DataProviderType=" & Session("gs_DataProvider") & "&")
                lnkSetLogFileLocation.Attributes.Add("href", "javascript:OpenCustomizedPage('" & Session("strAdminPageSetting") & "','Options','status=1,top=20,left=70,toolbar=0,width=850,height=800,scrollbars=1,resizable=1')")
                lnkSetLinkFileLocation.Attributes.Add("href", "javascript:OpenCustomizedPage('" & Session("strAdminPageSetting") & "','Options','status=1,top=20,left=70,toolbar=0,width=850,height=800,scrollbars=1,resizable=1')")

            End If

        End If
       
    End Sub

End Class
