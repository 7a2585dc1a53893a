' Maintains the single company record behind a settings page. On first load it fills the date and
' currency lists, reads the first Company row into the form, applies permissions and custom
' captions, and attaches client-side handlers. Saving validates the custom fields, then builds one
' UPDATE when Company has rows or one INSERT when it has none, and refreshes the closing-date,
' fiscal-year and currency session values. Logo uploads are written to disk, rescaled and stored
' as bytes in Company.CompanyLogo, and removal sets that column to NULL. Other handlers copy the
' invoice message into Client and Project rows and drive the confirmation panels, with session
' holding the connection, provider and permission flags they all share.
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web.UI
Imports System.Data.OleDb
Imports System.Web.Mail
Imports System.IO
Imports System.Web.UI.HtmlControls
Imports System.Globalization
Partial Class frmComp
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Built fresh in FormCompany_Init on every request, before Load runs, so fp_Save can validate
    ''' the custom fields and Page_PreRender can render them. It is not carried across postbacks.
    ''' </summary>
    Private objCustomUICompany As clsCustomFields

    Protected Sub FormCompany_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles FormCompany.Init

        ' Five matches the five custom text boxes handed over below and the Other1 to Other5
        ' columns that fp_GetData reads and fp_Save writes.
        gi_CustomCount = 5
        objCustomUICompany = New clsCustomFields
        ' The array order is the order of Other1 to Other5, so txtCust1 pairs with Other1 and
        ' txtcust5 with Other5.
        objCustomUICompany.CustomTextBoxes = New TextBox() {txtCust1, txtCust2, txtCust3, txtCust4, txtcust5}
        objCustomUICompany.CustomModuleID = "Company"
        ' The postback flag is copied at Init time, so the helper sees the same value that
        ' Page_Load tests.
        objCustomUICompany.IsPagePostBack = Page.IsPostBack
    End Sub
    'The Actions column in the New Company form should not be shown for all other versions, hide Actions Module
    'Custom labels can contain apostrophe
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FormCompany.Load

        ' A session whose stored ID differs from the current session ID counts as expired.
        ' Response.End stops the request here, so none of the loading below runs.
        If (Session("ID") <> Session.SessionID) Then

            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' Without company access the page writes only the permission message and ends. This check
        ' runs on postbacks too, so no button handler runs for such a user.
        If Session("MainSecurity_COMPANY") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        gp_AddGlobalClientVar(Page)

        ' Everything in this block runs only on the first GET; on postbacks the controls keep
        ' their values and attributes through view state. Order matters here: the lists must be
        ' filled before fp_GetData selects values in them, and fp_GetCompanySecurity must set the
        ' session flags before fp_ImplementCompanySecurity reads them.
        If Not Page.IsPostBack Then
            If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
                lnkLicense.Style.Add("display", "none")
            End If
            'Fill the Drop down Lists.
            gp_FillDateDropdowns(ddClosingMonth, ddClosingDay, ddClosingYear, False)
            ' 1900 is put at the top of the closing-year list because fp_Save stores 01/01/1900
            ' when no closing date is chosen. When fp_GetData reads that date back, it selects
            ' year 1900, which must then exist in the list.
            ddClosingYear.Items.Insert(0, "1900")

            gp_FillDateDropdowns(cmbDDMonth, cmbDDDay, cmbDDYear, False)
            gp_FillDateDropdowns(cmbStartMonth, cmbStartDay, cmbStartYear, False)
            fp_FillHomeCurrencyDD()
            fp_SetMasking()
            fp_GetData()
            fp_ControlAttributes()
            fp_GetCompanySecurity(Session("gs_UserID").ToString)
            ' This sets the logo add and remove controls from the update permission, replacing the
            ' states that fp_GetData chose from whether a logo exists.
            fp_ImplementCompanySecurity()
            fp_GetCommpanyCustomLabel()
            ' The client gets the culture's short date pattern in lower case with a two-digit
            ' year. For a pattern of M/d/yyyy the hidden field holds m/d/yy, and for dd/MM/yyyy it
            ' holds dd/mm/yy.
            currentDateString.Value = DateTimeFormatInfo.CurrentInfo.ShortDatePattern.ToLower
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
            gp_SetDDmonthDDdayLocation(cmbDDMonth, cmbDDDay)
            gp_SetDDmonthDDdayLocation(cmbStartMonth, cmbStartDay)
            gp_SetDDmonthDDdayLocation(ddClosingMonth, ddClosingDay)



            ' If LogoPic still shows the error image, fp_GetData did not point it at the logo
            ' page. The remove controls are then turned off again after the security step may have
            ' enabled them.
            If LogoPic.ImageUrl = "../images/Buttons/LogoError.png" Then
                cmdRemove.Enabled = False
                lnkRemove.Enabled = False
            End If

        End If
    End Sub
    Private Sub fp_FillHomeCurrencyDD()

        Dim strKey As String = ""

        ' SQL Server joins strings with +, while the other providers use &, so the same display
        ' text is built in each dialect. For Country Canada and symbol C$ the Name column reads
        ' Canada [ C$ ]; fp_Save later cuts the symbol back out from between the brackets.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            strKey = "SELECT CurrencyID,Country + ' [ ' + CurrencySymbol  + ' ] ' AS Name from CurrencyMultiplier ORDER BY Country;"
        Else
            strKey = "SELECT CurrencyID,Country & "" [ ""  & CurrencySymbol & "" ] ""  AS Name from CurrencyMultiplier ORDER BY Country;"
        End If
        Dim dt As DataTable
        dt = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), strKey)
        ddHomeCurrency.DataTextField = "Name"
        ddHomeCurrency.DataValueField = "CurrencyID"
        ddHomeCurrency.DataSource = dt
        ddHomeCurrency.DataBind()
        ' A blank first entry whose value is Guid.Empty stands for no home currency. fp_Save
        ' compares against that value, and because the entry's text is empty it leaves
        ' HomeCurrencySymbol as it was.
        ddHomeCurrency.Items.Insert(0, New ListItem("", Guid.Empty.ToString()))
    End Sub
    Private Sub fp_GetData()
        Dim strKey As String = ""
        Dim dtCurrDate As DateTime
        strKey = "SELECT * " & _
                 "FROM Company;"
        Try
            Dim dt As DataTable
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strKey, 0, 0, 100, True)
            Dim b As [Byte]()
            Dim img As System.Drawing.Image
            Dim stream As MemoryStream
            If dt IsNot Nothing Then
                ' Only the first Company row is read and any further rows are ignored. Appending
                ' an empty string turns DBNull into text, so each box can be assigned directly.
                If dt.Rows.Count > 0 Then
                    txtCompName.Text = dt.Rows(0)("CoName") & ""
                    ' The loaded name is kept in view state so fp_SaveCompanyInfo can tell whether
                    ' the user changed it before saving.
                    ViewState("CurrentCompany Name") = dt.Rows(0)("CoName") & ""
                    txtAddress.Text = dt.Rows(0)("CoAddress") & ""
                    txtCity.Text = dt.Rows(0)("CoCity") & ""
                    txtZip.Text = dt.Rows(0)("CoZip") & ""
                    txtState.Text = dt.Rows(0)("CoState") & ""
                    txtCountry.Text = dt.Rows(0)("CoCountry") & ""
                    txtEmail.Text = dt.Rows(0)("CoEmail") & ""
                    txtPhone.Text = dt.Rows(0)("CoPhone") & ""
                    txtEmpID.Text = dt.Rows(0)("CoEmployerID") & ""
                    txtAddress2.Text = dt.Rows(0)("CoAddress2") & ""
                    txtTaxID.Text = dt.Rows(0)("CoTaxID") & ""
                    txtFax.Text = dt.Rows(0)("CoFax") & ""
                    txtweb.Text = dt.Rows(0)("CoURL") & ""
                    txtCust1.Text = dt.Rows(0)("Other1") & ""
                    txtCust2.Text = dt.Rows(0)("Other2") & ""
                    txtCust3.Text = dt.Rows(0)("Other3") & ""
                    txtCust4.Text = dt.Rows(0)("Other4") & ""
                    txtcust5.Text = dt.Rows(0)("Other5") & ""
                    txtMsgOnInvoice.Text = dt.Rows(0)("MessageOnInvoice") & ""
                    txtMST.Text = dt.Rows(0)("MainServiceTax") & ""
                    txtMET.Text = dt.Rows(0)("MainExpenseTax") & ""

                    ' Each stored date is split into day, month and year selections, and a NULL
                    ' column selects the DD, MM and YYYY entries that fp_Save treats as no date. A
                    ' CoFYBeginDate of 15 March 2020 selects 15, 3 and 2020.
                    If IsDBNull(dt.Rows(0)("CoFYBeginDate")) = False Then
                        dtCurrDate = dt.Rows(0)("CoFYBeginDate")

                        cmbStartDay.SelectedValue = dtCurrDate.Day
                        cmbStartMonth.SelectedValue = dtCurrDate.Month
                        cmbStartYear.SelectedValue = dtCurrDate.Year
                    Else
                        cmbStartDay.SelectedValue = "DD"
                        cmbStartMonth.SelectedValue = "MM"
                        cmbStartYear.SelectedValue = "YYYY"
                    End If
                    If IsDBNull(dt.Rows(0)("ClosingDate")) = False Then
                        dtCurrDate = dt.Rows(0)("ClosingDate")

                        ddClosingDay.SelectedValue = dtCurrDate.Day
                        ddClosingMonth.SelectedValue = dtCurrDate.Month
                        ddClosingYear.SelectedValue = dtCurrDate.Year

                    Else
                        ddClosingDay.SelectedValue = "DD"
                        ddClosingMonth.SelectedValue = "MM"
                        ddClosingYear.SelectedValue = "YYYY"
                    End If

                    If IsDBNull(dt.Rows(0)("CoFYEndDate")) = False Then
                        dtCurrDate = dt.Rows(0)("CoFYEndDate")

                        cmbDDDay.SelectedValue = dtCurrDate.Day
                        cmbDDMonth.SelectedValue = dtCurrDate.Month
                        cmbDDYear.SelectedValue = dtCurrDate.Year
                    Else
                        cmbDDDay.SelectedValue = "DD"
                        cmbDDMonth.SelectedValue = "MM"
                        cmbDDYear.SelectedValue = "YYYY"
                    End If

                    ' The logo bytes are decoded once only to confirm they form an image:
                    ' Image.FromStream throws on bad data, and the Catch below rethrows it. The
                    ' decoded image is disposed at once, and the page shows the logo through
                    ' frmCompanyLogo.aspx instead.
                    If Not IsDBNull(dt.Rows(0)("CompanyLogo")) Then
                        b = CType(dt.Rows(0)("CompanyLogo"), [Byte]()) 'GET IMAGE 
                        stream = New MemoryStream(b)
                        img = System.Drawing.Image.FromStream(stream) 'MAKE AN IMAGE
                        img.Dispose()

                        LogoPic.ImageAlign = ImageAlign.Middle
                        LogoPic.ImageUrl = "~/Company/frmCompanyLogo.aspx"


                        ' With a stored logo only removal is offered, and without one only adding
                        ' is. On first load fp_ImplementCompanySecurity runs afterwards and resets
                        ' these from the update permission.
                        cmdAdd.Enabled = False
                        lnkAdd.Enabled = False
                        cmdRemove.Enabled = True
                        lnkRemove.Enabled = True
                        stream.Close()
                    Else

                        cmdAdd.Enabled = True
                        lnkAdd.Enabled = True
                        cmdRemove.Enabled = False
                        lnkRemove.Enabled = False

                    End If
                    'Set Home Currency
                    If IsDBNull(dt.Rows(0)("CurrencyID")) = False Then
                        ' The stored currency GUID is matched against the list values from
                        ' fp_FillHomeCurrencyDD, so that list must be bound first.
                        ddHomeCurrency.SelectedValue = dt.Rows(0)("CurrencyID").ToString
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure, including logo bytes that cannot be decoded, goes up to Page_Load
            ' unchanged.
            Throw
        End Try
    End Sub
    Private Sub fp_ControlAttributes()

        ' Help, input filters and link behaviour all run in the browser. These attributes name
        ' client script functions; the server only attaches them, and only on first load.
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/company.htm',0)")
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/company.htm',0)")
        txtAddress.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event);")
        txtAddress.Attributes.Add("onblur", "javascript:CleanString(this);")
        txtAddress2.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event);")
        txtAddress2.Attributes.Add("onblur", "javascript:CleanString(this);")
        txtMsgOnInvoice.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event);")
        txtMsgOnInvoice.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this);")

        ' The tax ID gets the checkPhoneFax key filter first. If gf_SetMaskAttributes reports that
        ' no mask was applied for Company.CoTaxID, the same filter is set again.
        txtTaxID.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")

        If gf_SetMaskAttributes(txtTaxID, gf_chkMask("Company", "CoTaxID")) = False Then
            txtTaxID.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        ' Each date triple is validated as a unit: a change to its day, month or year list passes
        ' all three control IDs to validateDates2.
        ddClosingDay.Attributes.Add("onchange", "javascript:validateDates2('ddClosingDay','ddClosingMonth','ddClosingYear')")
        ddClosingMonth.Attributes.Add("onchange", "javascript:validateDates2('ddClosingDay','ddClosingMonth','ddClosingYear')")
        ddClosingYear.Attributes.Add("onchange", "javascript:validateDates2('ddClosingDay','ddClosingMonth','ddClosingYear')")

        cmbStartDay.Attributes.Add("onchange", "javascript:validateDates2('cmbStartDay','cmbStartMonth','cmbStartYear')")
        cmbStartMonth.Attributes.Add("onchange", "javascript:validateDates2('cmbStartDay','cmbStartMonth','cmbStartYear')")
        cmbStartYear.Attributes.Add("onchange", "javascript:validateDates2('cmbStartDay','cmbStartMonth','cmbStartYear')")

        cmbDDDay.Attributes.Add("onchange", "javascript:validateDates2('cmbDDDay','cmbDDMonth','cmbDDYear')")
        cmbDDMonth.Attributes.Add("onchange", "javascript:validateDates2('cmbDDDay','cmbDDMonth','cmbDDYear')")
        cmbDDYear.Attributes.Add("onchange", "javascript:validateDates2('cmbDDDay','cmbDDMonth','cmbDDYear')")
        ' The web and email boxes behave like links. Double-clicks and key presses go through
        ' script (OpenURL or OpenDefaultEmailClient), and the cursor turns to a hand on hover.
        txtweb.Attributes.Add("ondblclick", "javascript:ValidateUrl(this,true)")
        txtweb.Attributes.Add("onblur", "javascript:ValidateUrlOnly(this,true)")
        txtweb.Attributes.Add("onkeypress", "javascript:return OpenURL(this,event)")
        txtweb.Attributes.Add("onmouseover", "this.style.cursor='hand'")
        txtweb.Attributes.Add("onmouseout", "this.style.cursor='default'")

        txtEmail.Attributes.Add("ondblclick", "javascript:validateEmail(this,true)")
        txtEmail.Attributes.Add("onblur", "javascript:validateEmail(this,true,false)")
        txtEmail.Attributes.Add("onkeypress", "javascript:return OpenDefaultEmailClient(this,event)")
        txtEmail.Attributes.Add("onmouseover", "this.style.cursor='hand'")
        txtEmail.Attributes.Add("onmouseout", "this.style.cursor='default'")
    End Sub
    ''' <summary>
    ''' Captions are resolved in two steps. First, defaults go into session keys
    ''' gs_Company_CusLabels_0 to _14 and field types go into view state; then CustomLabel rows for
    ''' the Company table overwrite them, matched on the upper-cased cFieldName.
    ''' </summary>
    Private Sub fp_GetCommpanyCustomLabel()
        Dim strSQLString As String = String.Empty
        'Set Labels of text boxes from session vars
        Session("gs_Company_CusLabels_0") = "Company"
        Session("gs_Company_CusLabels_1") = "Custom 1"
        Session("gs_Company_CusLabels_2") = "Custom 2"
        Session("gs_Company_CusLabels_3") = "Custom 3"
        Session("gs_Company_CusLabels_4") = "Custom 4"
        Session("gs_Company_CusLabels_5") = "Custom 5"
        Session("gs_Company_CusLabels_6") = "State Label"
        Session("gs_Company_CusLabels_7") = "Employer ID"
        Session("gs_Company_CusLabels_8") = "Zip"
        Session("gs_Company_CusLabels_9") = "State"
        Session("gs_Company_CusLabels_10") = "Fax "
        Session("gs_Company_CusLabels_11") = "Phone "
        Session("gs_Company_CusLabels_12") = "Main Service Tax"
        Session("gs_Company_CusLabels_13") = "Main Expense Tax"
        Session("gs_Company_CusLabels_14") = "Tax ID"
        ' Each custom field defaults to type Text. A CustomLabel row for that field replaces the
        ' type with its cFieldType, or with an empty string when that column is NULL.
        ViewState("Other1TypeCompany") = "Text"
        ViewState("Other2TypeCompany") = "Text"
        ViewState("Other3TypeCompany") = "Text"
        ViewState("Other4TypeCompany") = "Text"
        ViewState("Other5TypeCompany") = "Text"

        Try
            Dim dt As DataTable
            Dim dr1 As DataRow
            Dim UCaseFieldNamevar As String

            strSQLString = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType " &
                            "FROM CustomLabel " &
                            "WHERE cTableName = 'Company';"
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQLString, 0, 10, CType(Session("MaximumRecords"), Integer), True)


            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    For Each dr1 In dt.Rows
                        UCaseFieldNamevar = CStr(dr1("cFieldName")).ToUpper
                        Select Case UCaseFieldNamevar
                            Case "CAPTION"
                                ' The CAPTION row replaces the default only when its caption is
                                ' non-empty. The other cases below also accept an empty caption,
                                ' which then leaves the label's markup text in place because of
                                ' the blank checks after the loop.
                                If Not IsDBNull(dr1("cFieldCaption")) And (dr1("cFieldCaption") & "" <> "") Then
                                    Session("gs_Company_CusLabels_0") = dr1("cFieldCaption")
                                End If
                            Case "OTHER1"
                                If Not IsDBNull(dr1("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_1") = dr1("cFieldCaption")
                                End If
                                ViewState("Other1TypeCompany") = dr1("cFieldType") & ""
                            Case "OTHER2"
                                If Not IsDBNull(dr1("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_2") = dr1("cFieldCaption")
                                End If
                                ViewState("Other2TypeCompany") = dr1("cFieldType") & ""
                            Case "OTHER3"

                                If Not IsDBNull(dr1("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_3") = dr1("cFieldCaption")
                                End If
                                ViewState("Other3TypeCompany") = dr1("cFieldType") & ""
                            Case "OTHER4"
                                If Not IsDBNull(dr1("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_4") = dr1("cFieldCaption")
                                End If
                                ViewState("Other4TypeCompany") = dr1("cFieldType") & ""
                            Case "OTHER5"
                                If Not IsDBNull(dr1("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_5") = dr1("cFieldCaption")
                                End If
                                ViewState("Other5TypeCompany") = dr1("cFieldType") & ""
                            Case "STATE "
                                If Not IsDBNull(dr1("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_6") = dr1("cFieldCaption")
                                End If
                            Case "EMPLOYER ID"
                                If Not IsDBNull(dr1("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_7") = dr1("cFieldCaption")
                                End If
                            ' ZIP LABEL feeds key 8, shown on lblZip, and STATE LABEL feeds key 9,
                            ' shown on lblState. Keys 0, 6, 7, 10 and 11 are stored in session but
                            ' not applied to any label here.
                            Case "ZIP LABEL"
                                If Not IsDBNull(dr1("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_8") = dr1("cFieldCaption")
                                End If
                            Case "STATE LABEL"
                                If Not IsDBNull(dr1("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_9") = dr1("cFieldCaption")
                                End If
                            Case "FAX"
                                If Not IsDBNull(dr1("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_10") = dr1("cFieldCaption")
                                End If
                            Case "PHONE"
                                If Not IsDBNull(dr1("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_11") = dr1("cFieldCaption")
                                End If
                            Case "MAIN SERVICE TAX (MST)"
                                If Not IsDBNull(dr1("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_12") = dr1("cFieldCaption")
                                End If
                            Case "MAIN EXPENSE TAX (MET)"
                                If Not IsDBNull(dr1("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_13") = dr1("cFieldCaption")
                                End If
                            Case "COTAXID"
                                If Not IsDBNull(dr1("cFieldCaption")) Then
                                    Session("gs_Company_CusLabels_14") = dr1("cFieldCaption")
                                End If
                        End Select
                    Next
                End If
            End If
        Catch ex As Exception
        Finally
        End Try


        ' Any error while reading CustomLabel is swallowed, so the defaults set above remain. A
        ' label is replaced only when its session value is non-blank after trimming, and a colon
        ' is appended, so a caption of Region shows as Region:.
        If (Trim(Session("gs_Company_CusLabels_1") & "") <> "") Then
            lblCustom1.Text = Session("gs_Company_CusLabels_1") & ":"
        End If
        If (Trim(Session("gs_Company_CusLabels_2") & "") <> "") Then
            lblCustom2.Text = Session("gs_Company_CusLabels_2") & ":"
        End If
        If (Trim(Session("gs_Company_CusLabels_3") & "") <> "") Then
            lblCustom3.Text = Session("gs_Company_CusLabels_3") & ":"
        End If
        If (Trim(Session("gs_Company_CusLabels_4") & "") <> "") Then
            lblCustom4.Text = Session("gs_Company_CusLabels_4") & ":"
        End If
        If (Trim(Session("gs_Company_CusLabels_5") & "") <> "") Then
            lblCustom5.Text = Session("gs_Company_CusLabels_5") & ":"
        End If
        If (Trim(Session("gs_Company_CusLabels_8") & "") <> "") Then
            lblZip.Text = Session("gs_Company_CusLabels_8") & ":"
        End If
        If (Trim(Session("gs_Company_CusLabels_9") & "") <> "") Then
            lblState.Text = Session("gs_Company_CusLabels_9") & ":"
        End If

        'Replacing user-specific labels for MET and MST Taxes

        If (Trim(Session("gs_Company_CusLabels_12") & "") <> "") Then
            Label2.Text = Session("gs_Company_CusLabels_12") & ":"
        End If

        If (Trim(Session("gs_Company_CusLabels_13") & "") <> "") Then
            Label3.Text = Session("gs_Company_CusLabels_13") & ":"
        End If

        If (Trim(Session("gs_Company_CusLabels_14") & "") <> "") Then
            lblTaxID.Text = Session("gs_Company_CusLabels_14") & ":"
        End If

    End Sub

    Private Sub fp_ImplementCompanySecurity()

        ' All seven save, apply and logo controls follow the single AllowUpdate_Company flag. A
        ' user without update rights sees them all disabled, and one with rights gets logo add and
        ' remove both enabled.
        cmdSave.Enabled = Session("AllowUpdate_Company")
        lnkSave.Enabled = Session("AllowUpdate_Company")
        btnImgApply.Enabled = Session("AllowUpdate_Company")
        cmdAdd.Enabled = Session("AllowUpdate_Company")
        lnkAdd.Enabled = Session("AllowUpdate_Company")
        cmdRemove.Enabled = Session("AllowUpdate_Company")
        lnkRemove.Enabled = Session("AllowUpdate_Company")
    End Sub
    ''' <summary>
    ''' Turns the user's security string into read and update flags in session. Both flags default
    ''' to True and stay that way whenever security is off.
    ''' </summary>
    Private Sub fp_GetCompanySecurity(ByVal UID As String)
        Dim i As Short

        ' Three slots, each defaulting to 1, meaning allowed. Slot 0 holds read access and slot 1
        ' holds update access; slot 2 is filled but not read here.
        Dim SecurityArray(2) As Byte
        Dim SecurityStr As String
        Dim CompanyID As Short
        For i = 0 To 2
            SecurityArray(i) = CByte("1")
        Next i

        'Default Values
        Session("AllowRead_Company") = True
        Session("AllowUpdate_Company") = True

        If Session("gb_SecurityOn") = True Then
            SecurityStr = gf_GetSecuritySettings(7, UID, CType(Session("cnGlobal"), OleDbConnection), True, False)
            ' Empty entries between pipes count as allowed. Each Replace pass is non-overlapping,
            ' so a run of empties needs several passes: |||| becomes |1||1| on the first pass and
            ' |1|1|1| on the second.
            SecurityStr = SecurityStr.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            If Left(SecurityStr, 1) = "|" Then
                ' A leading pipe means the string is wrapped in pipes. Mid from position 2 for
                ' Length - 2 characters drops the first and last character, so |1|0|1| becomes
                ' 1|0|1, with the flags at even indexes.
                SecurityStr = Mid(SecurityStr, 2, SecurityStr.Length - 2)
            End If
            ' Stepping by two reads one character per entry, so 1|0|1 gives 1, 0 and 1. Each slot
            ' is first set to 1 and then to the parsed digit. A non-digit makes CByte throw and
            ' leaves the 1, and entries past the third fall outside the array and are ignored by
            ' the empty Catch blocks.
            For i = 0 To CShort(Len(Trim(SecurityStr)) - 1) Step 2
                Try
                    SecurityArray(CompanyID) = CByte("1")
                Catch
                End Try
                Try
                    SecurityArray(CompanyID) = CByte(SecurityStr.Substring(i, 1))
                Catch
                End Try
                CompanyID = CShort(CompanyID + 1)
            Next i
            If SecurityArray(0) = 0 Then
                Session("AllowRead_Company") = False
            End If

            ' Losing read access ends the response with the root permission message, which also
            ' stops Page_Load before the form is filled.
            If Session("AllowRead_Company") = False Then
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessageRoot)
                Response.End()
            End If
            If SecurityArray(1) = 0 Then
                Session("AllowUpdate_Company") = False
            End If
        End If
    End Sub
    Private Sub lnkLicense_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkLicense.Click
        ' The license page gets this page as its return target through session. Passing True to
        ' Redirect ends the current response.
        Session("ReturnURL") = "../Company/frmComp.aspx"
        Response.Redirect("frmlicense.aspx", True)
    End Sub

    ''' <summary>
    ''' Doubles each apostrophe so the text can sit inside a single-quoted SQL literal; Baker's Shop
    ''' becomes Baker''s Shop. Nothing is passed back unchanged.
    ''' </summary>
    Private Function fp_SqlText(ByVal value As String) As String
        If value Is Nothing Then Return value
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Tries the current culture first and the invariant culture second, then writes the number in
    ''' invariant format for SQL; text that neither culture parses becomes the literal NULL.
    ''' NumberStyles.Float allows no thousands separator, so under en-US 7,5 fails both tries and
    ''' gives NULL, while under de-DE it parses as 7.5.
    ''' </summary>
    Private Function fp_SqlNumber(ByVal value As String) As String
        Dim number As Double
        If Double.TryParse(value, NumberStyles.Float, CultureInfo.CurrentCulture, number) OrElse Double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then
            Return number.ToString(CultureInfo.InvariantCulture)
        End If
        Return "NULL"
    End Function

    ''' <summary>
    ''' Builds and runs the single statement that stores the form. The custom-field check comes
    ''' first, so invalid Other values stop the save before any SQL is built.
    ''' </summary>
    Protected Sub fp_Save()

        Dim strStartDate As String = ""
        Dim strEndDate As String = ""
        Dim strDeadDate As String = ""
        Dim strClosingDate As String = ""
        Dim strClosingDateUS As String = ""
        Dim CoFYBegDate As String = ""
        Dim strFYBeginDate As String = ""
        Dim strFYEndDate As String = ""
        Dim strSQLString As String = ""
        Dim strCount As String
        Dim strMST As String
        Dim strMET As String

        If objCustomUICompany.ValidateOtherFieldsForTypes(Me.Page) = False Then
            Exit Sub
        End If

        ' The row count picks the statement: more than zero updates the existing data, and zero
        ' inserts a first row. If the scalar comes back empty, neither branch runs and
        ' strSQLString still holds this count query when it is executed below.
        strSQLString = "SELECT COUNT(*) FROM Company;"
        strCount = ""
        strCount = gf_ExecuteQueryScalar(strSQLString, CType(Session("cnGlobal"), OleDbConnection))

        If Not strCount = "" Then
            If CType(strCount, Integer) > 0 Then
                ' The UPDATE has no WHERE clause, so it writes to every Company row. Each fragment
                ' ends with a comma because LastUpdated, appended last, closes the list with a
                ' semicolon.
                strSQLString = "UPDATE Company SET "
                ' A placeholder anywhere in a date triple stores NULL. Otherwise the date is
                ' rebuilt with gf_ConvertDateToString and written through MakeUSDATE, wrapped in #
                ' for JET and in quotes for other providers.
                If cmbStartMonth.SelectedValue = "MM" Or cmbStartDay.SelectedValue = "DD" Or cmbStartYear.SelectedValue = "YYYY" Then
                    strSQLString &= "CoFYBeginDate = NULL,"
                Else
                    strFYBeginDate = gf_ConvertDateToString(cmbStartDay.SelectedValue, cmbStartMonth.SelectedValue, cmbStartYear.SelectedValue)
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        strSQLString += "CoFYBeginDate = #" & MakeUSDATE(CDate(strFYBeginDate), False) & "#, "
                    Else
                        strSQLString += "CoFYBeginDate = '" & MakeUSDATE(CDate(strFYBeginDate), False) & "',"
                    End If
                End If
                If cmbDDMonth.SelectedValue = "MM" Or cmbDDDay.SelectedValue = "DD" Or cmbDDYear.SelectedValue = "YYYY" Then
                    strSQLString &= "CoFYEndDate = NULL,"
                Else
                    strFYEndDate = gf_ConvertDateToString(cmbDDDay.SelectedValue, cmbDDMonth.SelectedValue, cmbDDYear.SelectedValue)
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        strSQLString += "CoFYEndDate = #" & MakeUSDATE(CDate(strFYEndDate), False) & "#, "
                    Else
                        strSQLString += "CoFYEndDate = '" & MakeUSDATE(CDate(strFYEndDate), False) & "',"
                    End If
                End If
                ' A blank closing date is stored as 1 January 1900 rather than NULL, and
                ' strClosingDate keeps the same text for the session update after the save.
                ' Page_Load adds 1900 to the year list so this date can be shown again.
                If ddClosingMonth.SelectedValue = "MM" Or ddClosingDay.SelectedValue = "DD" Or ddClosingYear.SelectedValue = "YYYY" Then
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        strClosingDate = "1/1/1900"
                        strSQLString += "ClosingDate = #01/01/1900#, "
                    Else
                        strClosingDate = "1/1/1900"
                        strSQLString += "ClosingDate = '01/01/1900',"
                    End If
                Else
                    strClosingDate = gf_ConvertDateToString(ddClosingDay.SelectedValue, ddClosingMonth.SelectedValue, ddClosingYear.SelectedValue)
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        strSQLString += "ClosingDate = #" & MakeUSDATE(CDate(strClosingDate), False) & "#, "
                    Else
                        strSQLString += "ClosingDate = '" & MakeUSDATE(CDate(strClosingDate), False) & "',"
                    End If
                End If
                strClosingDateUS = strClosingDate
                ' Empty name, address, city, zip, state, country, email, phone and fax are stored
                ' as NULL.
                If Not txtCompName.Text = "" Then
                    strSQLString += "CoName = '" & fp_SqlText(txtCompName.Text) & "', "
                Else
                    strSQLString += "CoName = NULL, "
                End If

                If Not txtAddress.Text = "" Then
                    ' The first address line goes through gf_CleanString rather than fp_SqlText.
                    strSQLString += "CoAddress = '" & gf_CleanString(txtAddress.Text) & "', "
                Else
                    strSQLString += "CoAddress = NULL, "
                End If
                If Not txtCity.Text = "" Then
                    strSQLString += "CoCity ='" & fp_SqlText(txtCity.Text) & "', "
                Else
                    strSQLString += "CoCity = NULL, "
                End If
                If Not txtZip.Text = "" Then
                    strSQLString += "CoZip = '" & fp_SqlText(txtZip.Text) & "', "
                Else
                    strSQLString += "CoZip = NULL, "
                End If
                If Not txtState.Text = "" Then
                    strSQLString += "CoState = '" & fp_SqlText(txtState.Text) & "', "
                Else
                    strSQLString += "CoState = NULL, "
                End If
                If Not txtCountry.Text = "" Then
                    strSQLString += "CoCountry = '" & fp_SqlText(txtCountry.Text) & "', "
                Else
                    strSQLString += "CoCountry = NULL, "
                End If
                If Not txtEmail.Text = "" Then
                    strSQLString += "CoEmail = '" & fp_SqlText(txtEmail.Text) & "', "
                Else
                    strSQLString += "CoEmail = NULL, "
                End If
                If Not txtPhone.Text = "" Then
                    strSQLString += "CoPhone = '" & fp_SqlText(txtPhone.Text) & "', "
                Else
                    strSQLString += "CoPhone = NULL, "
                End If
                ' These columns are always written as quoted text, so clearing one of these boxes
                ' stores an empty string rather than NULL.
                strSQLString += "CoEmployerID = '" & fp_SqlText(txtEmpID.Text) & "', "
                strSQLString += "CoAddress2 = '" & fp_SqlText(txtAddress2.Text) & "', "
                strSQLString += "CoTaxID = '" & fp_SqlText(txtTaxID.Text) & "', "
                If Not txtFax.Text = "" Then
                    strSQLString += "CoFax = '" & fp_SqlText(txtFax.Text) & "', "
                Else
                    strSQLString += "CoFax = NULL, "
                End If
                strSQLString += "CoURL = '" & fp_SqlText(txtweb.Text) & "', "
                strSQLString += "Other1 = '" & fp_SqlText(txtCust1.Text) & "', "
                strSQLString += "Other2 = '" & fp_SqlText(txtCust2.Text) & "', "
                strSQLString += "Other3 = '" & fp_SqlText(txtCust3.Text) & "', "
                strSQLString += "Other4 = '" & fp_SqlText(txtCust4.Text) & "', "
                strSQLString += "Other5 = '" & fp_SqlText(txtcust5.Text) & "', "
                strSQLString += "MessageOnInvoice = '" & fp_SqlText(txtMsgOnInvoice.Text) & "', "
                If Not txtMST.Text = "" Then
                    ' The taxes are written as unquoted numbers, and text that fp_SqlNumber cannot
                    ' parse becomes NULL instead of breaking the statement.
                    strSQLString += "MainServiceTax = " & fp_SqlNumber(txtMST.Text) & ", "
                Else
                    strSQLString += "MainServiceTax = NULL, "
                End If
                If Not txtMET.Text = "" Then
                    strSQLString += "MainExpenseTax = " & fp_SqlNumber(txtMET.Text) & ", "
                Else
                    strSQLString += "MainExpenseTax = NULL, "
                End If
                ' Choosing the blank Guid.Empty entry passes an empty value to
                ' gf_AppendSQLUpdateString, and any other choice passes the selected currency
                ' GUID. The helper formats the assignment for the active provider.
                If (ddHomeCurrency.SelectedItem.Value = Guid.Empty.ToString) Then
                    strSQLString += gf_AppendSQLUpdateString("CurrencyID", String.Empty, "guid", Session("gs_DataProvider")) & ", "
                Else
                    strSQLString += gf_AppendSQLUpdateString("CurrencyID", ddHomeCurrency.SelectedValue.ToString, "guid", Session("gs_DataProvider")) & ", "
                End If

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ' LastUpdated holds the current time converted to UTC.
                    strSQLString += "LastUpdated= #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#;"
                Else
                    strSQLString += "LastUpdated= '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "';"
                End If

                ' The symbol is cut from between the brackets of the selected text. For Canada [
                ' C$ ] it starts just after index 7 and runs 12 - 7 - 1 = 4 characters, giving "
                ' C$ ", which is trimmed to C$. The blank first entry has empty text and leaves
                ' HomeCurrencySymbol unchanged.
                If ddHomeCurrency.SelectedItem.Text & "" <> "" Then
                    Session("HomeCurrencySymbol") = ddHomeCurrency.SelectedItem.Text.Substring(ddHomeCurrency.SelectedItem.Text.IndexOf("[") + 1, ddHomeCurrency.SelectedItem.Text.LastIndexOf("]") - ddHomeCurrency.SelectedItem.Text.LastIndexOf("[") - 1).Trim
                End If

            Else

                ' The insert path builds its closing date by hand. The lists are joined as
                ' day/month/year when the short date pattern is d/MM/yyyy or dd/MM/yyyy, and as
                ' month/day/year otherwise, so CDate reads them in the current culture.
                ' strDeadDate carries its own delimiters, and a blank closing date again becomes
                ' 1/1/1900.
                If ddClosingMonth.SelectedValue = "MM" Or ddClosingDay.SelectedValue = "DD" Or ddClosingYear.SelectedValue = "YYYY" Then
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        strDeadDate = "#1/1/1900#"
                        strClosingDateUS = "1/1/1900"
                    Else
                        strDeadDate = "'1/1/1900'"
                        strClosingDateUS = "1/1/1900"
                    End If
                Else
                    If (DateTimeFormatInfo.CurrentInfo.ShortDatePattern = "d/MM/yyyy") Or (DateTimeFormatInfo.CurrentInfo.ShortDatePattern = "dd/MM/yyyy") Then
                        strClosingDate = CDate(ddClosingDay.SelectedValue & "/" & ddClosingMonth.SelectedValue & "/" & ddClosingYear.SelectedValue)
                    Else
                        strClosingDate = CDate(ddClosingMonth.SelectedValue & "/" & ddClosingDay.SelectedValue & "/" & ddClosingYear.SelectedValue)
                    End If

                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        strClosingDateUS = MakeUSDATE(CDate(strClosingDate), False)
                        strDeadDate = "#" & MakeUSDATE(CDate(strClosingDate), False) & "# "
                    Else
                        strClosingDateUS = MakeUSDATE(CDate(strClosingDate), False)
                        strDeadDate = "'" & MakeUSDATE(CDate(strClosingDate), False) & "' "
                    End If
                End If

                ' Start and end dates follow the same rules as in the update path, but each
                ' variable holds a complete SQL literal, NULL or a delimited date, so it can go
                ' straight into VALUES.
                If cmbStartMonth.SelectedValue = "MM" Or cmbStartDay.SelectedValue = "DD" Or cmbStartYear.SelectedValue = "YYYY" Then
                    strStartDate = "NULL"

                Else
                    strStartDate = gf_ConvertDateToString(cmbStartDay.SelectedValue, cmbStartMonth.SelectedValue, cmbStartYear.SelectedValue)
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        strStartDate = "#" & MakeUSDATE(CDate(strStartDate), False) & "# "
                    Else
                        strStartDate = "'" & MakeUSDATE(CDate(strStartDate), False) & "' "
                    End If
                End If
                If cmbDDMonth.SelectedValue = "MM" Or cmbDDDay.SelectedValue = "DD" Or cmbDDYear.SelectedValue = "YYYY" Then
                    strEndDate = "NULL"

                Else
                    strEndDate = gf_ConvertDateToString(cmbDDDay.SelectedValue, cmbDDMonth.SelectedValue, cmbDDYear.SelectedValue)
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        strEndDate = " #" & MakeUSDATE(CDate(strEndDate), False) & "# "
                    Else
                        strEndDate = " '" & MakeUSDATE(CDate(strEndDate), False) & "' "
                    End If
                End If

                ' A blank or all-space tax box stores NULL, and text that is not a number also
                ' becomes NULL through fp_SqlNumber.
                If txtMST.Text.Trim = "" Then
                    strMST = "NULL"
                Else
                    strMST = fp_SqlNumber(txtMST.Text.Trim)
                End If
                If txtMET.Text.Trim = "" Then
                    strMET = "NULL"
                Else
                    strMET = fp_SqlNumber(txtMET.Text.Trim)
                End If
                ' The column list has 26 names, and VALUES must keep the same order: 19 quoted
                ' text values from CoName through MessageOnInvoice, then the two taxes, the three
                ' dates, the currency and LastUpdated. Every text column is inserted as a quoted,
                ' trimmed string, so empty boxes store empty strings rather than NULL.
                strSQLString = "INSERT INTO Company(CoName,CoAddress,CoCity, "
                strSQLString &= " CoZip,CoState,CoCountry,CoEmail,CoPhone,CoEmployerID,CoAddress2, "
                strSQLString &= " CoTaxID,CoFax,CoURL,Other1,Other2,Other3,Other4,Other5,MessageOnInvoice, "
                strSQLString &= " MainServiceTax,MainExpenseTax,CoFYBeginDate,CoFYEndDate,ClosingDate,CurrencyID,LastUpdated) "
                strSQLString &= " VALUES ( '" & fp_SqlText(txtCompName.Text.Trim) & "','" & gf_CleanString(txtAddress.Text.Trim) _
                                & "','" & fp_SqlText(txtCity.Text.Trim) & "','" & fp_SqlText(txtZip.Text.Trim) _
                                & "','" & fp_SqlText(txtState.Text.Trim) & "','" & fp_SqlText(txtCountry.Text.Trim) _
                                & "','" & fp_SqlText(txtEmail.Text.Trim) & "','" & fp_SqlText(txtPhone.Text.Trim) _
                                & "','" & fp_SqlText(txtEmpID.Text.Trim) & "','" & fp_SqlText(txtAddress2.Text.Trim) _
                                & "','" & fp_SqlText(txtTaxID.Text.Trim) & "','" & fp_SqlText(txtFax.Text.Trim) _
                                & "','" & fp_SqlText(txtweb.Text.Trim) & "','" & fp_SqlText(txtCust1.Text.Trim) _
                                & "','" & fp_SqlText(txtCust2.Text.Trim) & "','" & fp_SqlText(txtCust3.Text.Trim) _
                                & "','" & fp_SqlText(txtCust4.Text.Trim) & "','" & fp_SqlText(txtcust5.Text.Trim) _
                                & "','" & fp_SqlText(txtMsgOnInvoice.Text.Trim) & "'," & strMST & "," & strMET _
                                & "," & strStartDate & "," & strEndDate & "," & strDeadDate & ","

                If (ddHomeCurrency.SelectedItem.Value = Guid.Empty.ToString) Then
                    strSQLString += gf_AppendSQLInsertString(String.Empty, "guid", Session("gs_DataProvider")) & ", "
                Else
                    strSQLString += gf_AppendSQLInsertString(ddHomeCurrency.SelectedValue.ToString, "guid", Session("gs_DataProvider")) & ", "
                End If

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    strSQLString += " #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#);"
                Else
                    strSQLString += " '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "');"
                End If

                If ddHomeCurrency.SelectedItem.Text & "" <> "" Then
                    Session("HomeCurrencySymbol") = ddHomeCurrency.SelectedItem.Text.Substring(ddHomeCurrency.SelectedItem.Text.IndexOf("[") + 1, ddHomeCurrency.SelectedItem.Text.LastIndexOf("]") - ddHomeCurrency.SelectedItem.Text.LastIndexOf("[") - 1).Trim
                End If

            End If
        End If

        ' The statement runs inside this Try, so a database error or a failed conversion of the
        ' row count shows one alert. The session values below are refreshed only after a
        ' successful execute.
        Try
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQLString)

            ' gs_ClosingDate takes the closing-date text prepared above, which is 1/1/1900 when
            ' none was chosen.
            Session("gs_ClosingDate") = CDate(strClosingDateUS)


            ' With no fiscal start chosen, the helper is given an empty string; otherwise it gets
            ' the chosen start date as text. Its result becomes gs_CoFYBeginDate.
            If cmbStartMonth.SelectedValue = "MM" Or cmbStartDay.SelectedValue = "DD" Or cmbStartYear.SelectedValue = "YYYY" Then
                'Get starting month and date of fiscal year including all other data.

                Session("gs_CoFYBeginDate") = gf_GetCurrentFiscalYearStartDate("")
            Else
                CoFYBegDate = gf_ConvertDateToString(cmbStartDay.SelectedValue, cmbStartMonth.SelectedValue, cmbStartYear.SelectedValue)
                Session("gs_CoFYBeginDate") = gf_GetCurrentFiscalYearStartDate(CoFYBegDate)
            End If

            Page.ClientScript.RegisterClientScriptBlock(GetType(frmComp), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data Updated successfully.','MID'); </script>")
            ' The event log records Modify when a row already existed and New when the insert
            ' created the first row.
            If CType(strCount, Integer) > 0 Then
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Company", "Modify", txtCompName.Text.Trim)
            Else
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Company", "New", txtCompName.Text.Trim)
            End If

        Catch ex As Exception
            Alert.Show("Company data could not be saved.", "alert")
        End Try

    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_SaveCompanyInfo()
    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveCompanyInfo()
    End Sub
    ''' <summary>
    ''' A changed name is saved at once only in HOST mode or when no original name was captured.
    ''' Otherwise PanelAlert appears, the form is disabled and the date lists are hidden, and
    ''' nothing is saved until cmdPnlOk_Click runs fp_Save. The comparison uses the trimmed box, so
    ''' added surrounding spaces do not count as a change.
    ''' </summary>
    Private Sub fp_SaveCompanyInfo()
        If Not ViewState("CurrentCompany Name") Is Nothing Then
            If ViewState("CurrentCompany Name") <> txtCompName.Text.Trim Then
                If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
                    fp_Save()
                Else
                    PanelAlert.Visible = True
                    Panel2.Enabled = False
                    pnlBottom.Enabled = False

                    ddClosingDay.Visible = False
                    ddClosingMonth.Visible = False
                    ddClosingYear.Visible = False
                    cmbStartDay.Visible = False
                    cmbStartMonth.Visible = False
                    cmbStartYear.Visible = False
                    cmbDDDay.Visible = False
                    cmbDDMonth.Visible = False
                    cmbDDYear.Visible = False
                End If

            Else
                fp_Save()
            End If
        Else
            fp_Save()
        End If
    End Sub
    Protected Sub fp_SetMasking()

        ' Each mask is looked up for its Company field and kept in view state. When
        ' gf_SetMaskAttributes reports that no mask was applied, phone, fax and zip all fall back
        ' to the checkPhoneFax key filter.
        ViewState("CompanyPhonFrmt") = gf_chkMask("Company", "Phone")
        If gf_SetMaskAttributes(txtPhone, CType(ViewState("CompanyPhonFrmt"), String)) = False Then
            txtPhone.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        ViewState("CompanyFaxFrmt") = gf_chkMask("Company", "Fax")
        If gf_SetMaskAttributes(txtFax, CType(ViewState("CompanyFaxFrmt"), String)) = False Then
            txtFax.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        ViewState("CompanyZipFrmt") = gf_chkMask("Company", "Zip")
        If gf_SetMaskAttributes(txtZip, CType(ViewState("CompanyZipFrmt"), String)) = False Then

            txtZip.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")

        End If
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' Closing happens in the browser: the registered script calls LogoutNavigator(false) when
        ' the response loads. Both close handlers use the same script key.
        Page.ClientScript.RegisterClientScriptBlock(GetType(frmComp), "Alert Message", "<script language=Javascript>  LogoutNavigator(false); </script>")
    End Sub

    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(frmComp), "Alert Message", "<script language=Javascript>  LogoutNavigator(false); </script>")
    End Sub

    Protected Sub btnImgApply_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnImgApply.Click

        ' The posted value of HiddenField1 decides the action. True copies the invoice message
        ' into every Client and Project row, and False does nothing. An empty value moves
        ' conformationPanel to 250px from the top, and btnYes, btnYesToAll and btnNo later move it
        ' back to 550px.
        If HiddenField1.Value = "True" Then
            Dim strSQL As String = String.Empty
            Try
                strSQL = "UPDATE Client SET MessageOnInvoice = '" & fp_SqlText(txtMsgOnInvoice.Text) & "';"
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQL)


                strSQL = "UPDATE Project SET MessageOnInvoice = '" & fp_SqlText(txtMsgOnInvoice.Text) & "';"
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQL)
            Catch ex As Exception
                ' Each UPDATE runs on its own, so a failure in the Project update leaves the
                ' Client update in place. Either failure shows the same alert.
                Alert.Show("Message on invoice could not be applied to clients and projects.", "alert")
            End Try
        Else
            If HiddenField1.Value = "False" Then
                'Following code is to do nothing.
            Else
                If HiddenField1.Value = "" Then
                    conformationPanel.Style.Add("top", "250px")
                    conformationPanel.Style.Add("left", "12px")

                End If
            End If
        End If
    End Sub
#Region "to have the custom fields displayed in the Custom Fields"

    ''' <summary>
    ''' Runs on every request after the event handlers, so the custom fields are built and rendered
    ''' from the state left by any save. The apply button's handler is reattached each time and
    ''' passes the prompt text to chkBlankInvMsg.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender

        'Set Confiemation Message modal popup for Message On Invoice Apply Button.
        btnImgApply.Attributes.Add("onclick", "javascript:chkBlankInvMsg('Message on invoice for all Clients will be reset. Do you want to continue?');")

        objCustomUICompany.CreateCustomList()
        objCustomUICompany.RenderCustomFields("")


    End Sub

#End Region

    Protected Sub btnNo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNo.Click
        conformationPanel.Style.Add("top", "550px")
        conformationPanel.Style.Add("left", "12px")
    End Sub

    ''' <summary>
    ''' Overwrites the invoice message in every Client and Project row, unlike btnYes_Click, which
    ''' fills only empty or NULL messages. Without update permission Exit Try skips both statements.
    ''' Errors are swallowed, and in every case the panel moves back to 550px.
    ''' </summary>
    Protected Sub btnYesToAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnYesToAll.Click
        Dim strSQL As String = String.Empty
        Try
            If Session("AllowUpdate_Company") = False Then Exit Try
            strSQL = "UPDATE Client SET MessageOnInvoice = '" & fp_SqlText(txtMsgOnInvoice.Text) & "';"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQL)

            strSQL = "UPDATE Project SET MessageOnInvoice = '" & fp_SqlText(txtMsgOnInvoice.Text) & "';"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQL)
        Catch ex As Exception
        End Try
        conformationPanel.Style.Add("top", "550px")

        conformationPanel.Style.Add("left", "12px")
    End Sub

    ''' <summary>
    ''' Only rows whose MessageOnInvoice is an empty string or NULL get the company message, so rows
    ''' that already carry their own message keep it.
    ''' </summary>
    Protected Sub btnYes_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnYes.Click
        Dim strSQL As String = String.Empty
        Try
            If Session("AllowUpdate_Company") = False Then Exit Try

            strSQL = "UPDATE Client SET MessageOnInvoice = '" & fp_SqlText(txtMsgOnInvoice.Text) & "' WHERE MessageOnInvoice ='' OR MessageOnInvoice IS NULL;"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQL)

            strSQL = "UPDATE Project SET MessageOnInvoice = '" & fp_SqlText(txtMsgOnInvoice.Text) & "' WHERE MessageOnInvoice ='' OR MessageOnInvoice IS NULL;"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQL)
        Catch ex As Exception
        End Try
        conformationPanel.Style.Add("top", "550px")

        conformationPanel.Style.Add("left", "12px")
    End Sub
    'Session 8498
    Protected Sub cmdPnlOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPnlOk.Click
        ' Confirms the name change. The form is restored from every change fp_SaveCompanyInfo
        ' made, and fp_Save then stores the values posted with this click.
        ddClosingDay.Visible = True
        ddClosingMonth.Visible = True
        ddClosingYear.Visible = True
        cmbStartDay.Visible = True
        cmbStartMonth.Visible = True
        cmbStartYear.Visible = True
        cmbDDDay.Visible = True
        cmbDDMonth.Visible = True
        cmbDDYear.Visible = True
        PanelAlert.Visible = False
        Panel2.Enabled = True
        pnlBottom.Enabled = True
        fp_Save()


    End Sub

    ''' <summary>
    ''' Drops the pending save and reverses every change fp_SaveCompanyInfo made to the panels and
    ''' date lists. The edited values stay in the boxes.
    ''' </summary>
    Protected Sub cmdPnlCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPnlCancel.Click
        ddClosingDay.Visible = True
        ddClosingMonth.Visible = True
        ddClosingYear.Visible = True
        cmbStartDay.Visible = True
        cmbStartMonth.Visible = True
        cmbStartYear.Visible = True
        cmbDDDay.Visible = True
        cmbDDMonth.Visible = True
        cmbDDYear.Visible = True
        PanelAlert.Visible = False
        Panel2.Enabled = True
        pnlBottom.Enabled = True
    End Sub

    Protected Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        pnlAddLogo.Style("display") = "none"
    End Sub

    Protected Sub lnkAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkAdd.Click
        fp_ShowAddLogoPanel()
    End Sub

    Protected Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdAdd.Click
        fp_ShowAddLogoPanel()
    End Sub

    Private Sub fp_ShowAddLogoPanel()
        ' The upload panel is shown through its display style at a fixed 160px offset, and
        ' cmdCancel_Click hides it again with display none.
        pnlAddLogo.Style("display") = "block"
        pnlAddLogo.Style.Add("top", "160px")
        pnlAddLogo.Style.Add("left", "160px")

    End Sub

    Protected Sub cmdAddLogo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAddLogo.Click
        fp_AddLogo()
    End Sub

    ''' <summary>
    ''' Saves the upload to the LinkedFilePath folder, then decodes it, rescales it through
    ''' ff_ShrinkLogoImage, re-encodes it in its own format and stores the bytes in the first
    ''' Company row. The copy on disk is left in place.
    ''' </summary>
    Private Sub fp_AddLogo()

        Dim objOleDBAdapter As OleDbDataAdapter = Nothing
        Dim objOledbCommandBuilder As OleDbCommandBuilder = Nothing
        Dim objRow As DataRow = Nothing
        Dim objOleDBDT As DataTable = Nothing
        Dim strFilePath As String = ""
        Dim p_name As String = ""
        Dim c As Integer
        Dim img As System.Drawing.Image = Nothing
        Dim imgSource As System.Drawing.Image = Nothing
        Dim p_extension As String = ""


        If Not myFile.PostedFile Is Nothing Then
            Dim postedFile As System.Web.HttpPostedFile = myFile.PostedFile

            If postedFile.FileName <> "" Then
                Dim fileName As String
                Dim directoryName As String

                Dim filenameWithoutExtension As String
                Dim fileAbsoluteName As String
                directoryName = Session("LinkedFilePath")
                ' The folder path is normalised to end with a backslash and written back to
                ' session, so paths joined by concatenation stay valid.
                If Not directoryName.EndsWith("\") Then
                    directoryName += "\"
                    Session("LinkedFilePath") = directoryName
                End If

                fileName = System.IO.Path.GetFileName(postedFile.FileName)
                fileAbsoluteName = directoryName + fileName
                p_extension = System.IO.Path.GetExtension(fileName)

                ' Only .bmp and .jpg pass, compared without regard to case. Any other choice
                ' raises an alert and leaves strFilePath empty, so the method ends below.
                If p_extension = "" Then
                    Alert.Show("This file does not have a program associated with it and therefore cannot be attached.", "alert")
                ElseIf p_extension.ToUpper <> ".BMP" And p_extension.ToUpper <> ".JPG" Then
                    Alert.Show("Please select either .bmp or .jpg file.", "alert")
                Else
                    filenameWithoutExtension = System.IO.Path.GetFileNameWithoutExtension(fileName)
                    Dim fNameWithDate As String
                    Dim tmpExtension As String

                    ' Existing files are never overwritten: a counter is appended to the original
                    ' base name until a name is free. With logo.jpg taken the upload becomes
                    ' logo1.jpg, then logo2.jpg, never logo12.jpg. c starts at zero on each call.
                    While (File.Exists(fileAbsoluteName) = True)
                        fNameWithDate = filenameWithoutExtension
                        tmpExtension = System.IO.Path.GetExtension(fileName)


                        c = c + 1

                        fNameWithDate = fNameWithDate & c
                        fileName = fNameWithDate + tmpExtension

                        fileAbsoluteName = directoryName + fileName
                    End While
                    Try

                        ' A failed save is swallowed: strFilePath stays empty, and the method
                        ' returns without any message.
                        postedFile.SaveAs(fileAbsoluteName)
                        strFilePath = fileAbsoluteName

                    Catch ex As Exception
                    End Try

                End If

            End If
        End If
        If strFilePath = "" Then
            Exit Sub
        End If

        Dim bytes() As Byte
        Dim actual_picturewidth As Integer
        Dim actual_pictureheight As Integer
        Dim p_NewHeight As Integer
        Dim p_NewWidth As Integer


        Try

            ' LastIndexOf is zero-based and Mid is one-based, so adding 2 starts right after the
            ' dot. For C:\x\logo.jpg the dot is at index 9, and Mid from position 11 returns jpg.
            p_name = Mid(strFilePath, strFilePath.LastIndexOf(".") + 2)

            If p_name.ToUpper <> "BMP" And p_name.ToUpper <> "JPG" Then
                Alert.Show("Please select either .bmp or .jpg file.", "alert")
                Exit Sub
            End If

            img = System.Drawing.Image.FromStream(New MemoryStream(File.ReadAllBytes(strFilePath))) ' read through Mono's IO (backslash paths), not GDI+
            If img.HorizontalResolution = 0 Then CType(img, System.Drawing.Bitmap).SetResolution(96, 96) ' no resolution read (any BMP here): 96, as Windows reports

            actual_pictureheight = img.Height
            actual_picturewidth = img.Width

            ' The target size is the pixel size shifted by the resolution's distance from 96:
            ' target width = HorizontalResolution + (Width - 96) = Width + dpi - 96. A
            ' 500-pixel-wide image becomes 476 wide at 72 dpi, keeps 500 at 96 dpi and grows to
            ' 554 at 150 dpi.
            p_NewWidth = img.Width - 96
            p_NewHeight = img.Height - 96
            ' in case of 300x600 no widht change but in case of 600x300 no height change both cases are handled

            If p_NewWidth = 0 Then
                ' A side of exactly 96 pixels gives a zero offset. Below 96 dpi the offset becomes
                ' 96 - dpi, so the target is dpi + (96 - dpi) = 96 and the side keeps its size; 72
                ' dpi gives 72 + 24. At 96 dpi or more the zero offset makes the side equal to the
                ' resolution.
                If img.HorizontalResolution < 96 Then
                    p_NewWidth = img.Width - img.HorizontalResolution
                End If

            End If

            If p_NewHeight = 0 Then
                If img.VerticalResolution < 96 Then
                    p_NewHeight = img.Height - img.VerticalResolution
                End If

            End If

            ' The original image is kept in imgSource so the Finally block can dispose it along
            ' with the rescaled bitmap that replaces img.
            imgSource = img
            img = ff_ShrinkLogoImage(img, img.HorizontalResolution + p_NewWidth, img.VerticalResolution + p_NewHeight)

            'Create a memory stream to save the file in, 
            'Create an array to hold the image
            Dim msImageFile As New IO.MemoryStream

            LogoPic.ImageUrl = "~/Company/frmCompanyLogo.aspx"

            ' The rescaled bitmap is re-encoded in the uploaded file's format, so a .jpg upload is
            ' stored as JPEG bytes and a .bmp upload as BMP.
            If UCase(p_name) = "BMP" Then
                img.Save(msImageFile, System.Drawing.Imaging.ImageFormat.Bmp)
            Else
                img.Save(msImageFile, System.Drawing.Imaging.ImageFormat.Jpeg)
            End If

            bytes = msImageFile.ToArray()
            msImageFile.Close()
            Try
                ' The command builder derives the UPDATE from SELECT *, so Update can write the
                ' changed CompanyLogo back. Rows(0) throws when Company has no rows, which ends in
                ' the alert below. LogoPic already points at the logo page, but the add and remove
                ' controls switch only after a successful write.
                objOleDBAdapter = New OleDbDataAdapter("SELECT * FROM Company;", CType(Session("cnGlobal"), OleDbConnection))
                objOleDBDT = New DataTable()
                objOledbCommandBuilder = New OleDbCommandBuilder(objOleDBAdapter)
                objOleDBAdapter.Fill(objOleDBDT)

                objRow = objOleDBDT.Rows(0)
                With objRow
                    .BeginEdit()
                    objRow.Item("CompanyLogo") = bytes
                    .EndEdit()

                End With

                objOleDBAdapter.Update(objOleDBDT)
            Catch ex As Exception
                Alert.Show("The logo could not be saved.", "alert")
                Exit Sub
            End Try
            cmdRemove.Enabled = True
            lnkRemove.Enabled = True
            cmdAdd.Enabled = False
            lnkAdd.Enabled = False
        Catch ex As System.BadImageFormatException
            Alert.Show("Please select a correct picture formate", "alert")
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmComp), "Alert Message", "<script language=Javascript> alert('Selected file does not have proper permissions or file has been removed.'); </script>")
        Finally
            ' The adapter, the command builder and both images are released here on every path,
            ' including the early Exit Sub after the extension check.
            If objOleDBAdapter IsNot Nothing Then
                objOleDBAdapter.Dispose()
            End If
            objOleDBAdapter = Nothing
            objOleDBDT = Nothing
            If objOledbCommandBuilder IsNot Nothing Then
                objOledbCommandBuilder.Dispose()
            End If
            objOledbCommandBuilder = Nothing
            objRow = Nothing
            If imgSource IsNot Nothing Then imgSource.Dispose()
            If img IsNot Nothing Then img.Dispose()
        End Try

    End Sub

    Protected Sub lnkRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkRemove.Click
        fp_RemoveLogo()
    End Sub

    Protected Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRemove.Click
        fp_RemoveLogo()

    End Sub
    ''' <summary>
    ''' Sets CompanyLogo to NULL in the first Company row through an adapter and command builder.
    ''' When the table is empty, the new row is never added to it, so Update has nothing to write.
    ''' LogoPic is cleared in Finally on every path, but the buttons switch only after a successful
    ''' update. Update errors are swallowed, while Fill runs outside the Try.
    ''' </summary>
    Private Sub fp_RemoveLogo()
        Dim rowCompany As DataRow
        Dim strOleDBCompany As String = "SELECT CompanyLogo,CoName FROM Company;"

        Dim objOleDBAdapter As New OleDbDataAdapter(strOleDBCompany, CType(Session("cnGlobal"), OleDbConnection))

        Dim objOleDBDT As New DataTable()

        Dim objOledbCommandBuilder As New OleDbCommandBuilder(objOleDBAdapter)

        objOleDBAdapter.Fill(objOleDBDT)
        rowCompany = Nothing
        If objOleDBDT.Rows.Count < 1 Then
            rowCompany = objOleDBDT.NewRow
        Else
            rowCompany = objOleDBDT.Rows(0)
        End If

        Try
            With rowCompany

                .BeginEdit()

                rowCompany.Item("CompanyLogo") = DBNull.Value

                .EndEdit()

            End With

            objOleDBAdapter.Update(objOleDBDT)
            LogoPic.ImageUrl = ""

            cmdAdd.Enabled = True
            lnkAdd.Enabled = True
            cmdRemove.Enabled = False
            lnkRemove.Enabled = False
        Catch ex As Exception

        Finally
            LogoPic.ImageUrl = ""
            objOleDBAdapter.Dispose()
            objOleDBAdapter = Nothing
            objOleDBDT = Nothing

            objOledbCommandBuilder.Dispose()
            objOledbCommandBuilder = Nothing

            rowCompany = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Draws the whole source image into a new 24-bit bitmap of exactly pImgWidth by pImgHeight,
    ''' stretching or squeezing it without keeping the aspect ratio, so nothing is cut away.
    ''' </summary>
    Private Function ff_ShrinkLogoImage(ByVal pImgSource As System.Drawing.Image, ByVal pImgWidth As Integer, ByVal pImgHeight As Integer) As System.Drawing.Image
        ' -------------------------------------------------------------------------
        ' Image cropping code adapted here from ASP.NET Cookbook, page 400.
        ' -------------------------------------------------------------------------
        Dim objSourceBitmap As System.Drawing.Bitmap
        Dim objTargetImage As System.Drawing.Image
        Dim objGraphics As System.Drawing.Graphics
        Dim intLeft, intTop, intTargetWidth, intTargetHeight, intSourceWidth, intSourceHeight As Integer
        'SET THE ORIGINAL WIDTH/HEIGHT
        intSourceWidth = pImgSource.Width
        intSourceHeight = pImgSource.Height
        'INITIALIZE THE MOST CROPPING AS POSSIBLE
        intLeft = 0
        intTop = 0
        intTargetWidth = 0
        intTargetHeight = 0
        'CROP THE HEIGHT OF THE IMAGE AS MUCH AS NECESSARY TO FIT INTO THE GIVEN DIMENSIONS
        intTargetWidth = pImgWidth
        intTargetHeight = pImgHeight
        ' APPLY THE SETTINGS ABOVE TO THE GRAPHIC LIBRARY
        objSourceBitmap = New System.Drawing.Bitmap(pImgWidth, pImgHeight, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
        ' The bitmap's resolution is set from its pixel size, so a 300 by 600 result reports 300
        ' by 600 dpi.
        objSourceBitmap.SetResolution(pImgWidth, pImgHeight)
        objGraphics = System.Drawing.Graphics.FromImage(objSourceBitmap)
        ' Clearing to white first makes transparent parts of the source come out white in the
        ' 24-bit result, which has no alpha channel.
        objGraphics.Clear(System.Drawing.Color.White)
        objGraphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
        ' INSERT THE IMAGE INTO THE GRAPHIC LIBRARY
        objGraphics.DrawImage(pImgSource, New System.Drawing.Rectangle(intLeft, intTop, intTargetWidth, intTargetHeight), New System.Drawing.Rectangle(0, 0, intSourceWidth, intSourceHeight), System.Drawing.GraphicsUnit.Pixel)
        ' RELEASE MEMORY
        objGraphics.Dispose()
        ' The graphics object is disposed here, but the bitmap goes back to the caller, which owns
        ' it and must dispose it.
        objTargetImage = objSourceBitmap
        Return objTargetImage
    End Function

End Class
