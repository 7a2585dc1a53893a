' Stand-in for the account host: the outside hosting service whose SOAP services 003's proxies
' (BQOHostWebServices, BQOHost2011WebServices) call. Compiled into 003 and served there (web.config
' handler BQOHost/*.asmx). It answers in the namespace that the request's operation element carries,
' and serves the operations 003 calls: CreateNewAccount records the account (a line in
' App_Data/accounts.txt, no password kept) and returns its new account ID and a message; GetVersion
' returns the version of the code that serves it. Any other operation gets a SOAP fault.
Imports System.IO
Imports System.Xml

Public Class AccountHostStandIn
    Implements IHttpHandler

    Private Const SoapNS As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Shared ReadOnly go_Lock As New Object

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim lo_Request As New XmlDocument
        lo_Request.Load(context.Request.InputStream)
        Dim lo_Body As XmlNode = lo_Request.GetElementsByTagName("Body", SoapNS)(0)
        Dim lo_Op As XmlElement = If(lo_Body Is Nothing, Nothing, lo_Body.SelectSingleNode("*"))
        Dim lo_Answer As New Dictionary(Of String, String)
        Select Case If(lo_Op Is Nothing, "", lo_Op.LocalName)
            Case "CreateNewAccount"
                Dim ls_ID As String = ""
                lo_Answer("CreateNewAccountResult") = fp_CreateAccount(context.Server.MapPath("~/App_Data/accounts.txt"), lo_Op, ls_ID)
                lo_Answer("strActID") = ls_ID
            Case "GetVersion"
                lo_Answer("GetVersionResult") = GetType(AccountHostStandIn).Assembly.GetName().Version.ToString
            Case Else
                context.Response.StatusCode = 500
        End Select
        context.Response.ContentType = "text/xml; charset=utf-8"
        Using w As XmlWriter = XmlWriter.Create(context.Response.Output)
            w.WriteStartElement("soap", "Envelope", SoapNS)
            w.WriteStartElement("Body", SoapNS)
            If context.Response.StatusCode = 500 Then
                w.WriteStartElement("Fault", SoapNS)
                w.WriteElementString("faultcode", "soap:Client")
                w.WriteElementString("faultstring", "The account host does not serve this operation.")
            Else
                w.WriteStartElement(lo_Op.LocalName & "Response", lo_Op.NamespaceURI)
                For Each lo_Item In lo_Answer
                    w.WriteElementString(lo_Item.Key, lo_Op.NamespaceURI, lo_Item.Value)
                Next
            End If
            w.WriteEndDocument()
        End Using
    End Sub

    ''' <summary>Records a new account (one per e-mail address); its ID goes back as strActID, empty when refused.</summary>
    Private Shared Function fp_CreateAccount(ByVal pFile As String, ByVal pOp As XmlElement, ByRef pID As String) As String
        Dim fp_Value = Function(ps_Name As String) If(pOp(ps_Name, pOp.NamespaceURI) Is Nothing, "", pOp(ps_Name, pOp.NamespaceURI).InnerText.Trim)
        Dim ls_Email As String = fp_Value("strEmail")
        If ls_Email = "" Then Return "An e-mail address is required."
        SyncLock go_Lock
            Directory.CreateDirectory(Path.GetDirectoryName(pFile))
            Dim ls_Lines() As String = If(File.Exists(pFile), File.ReadAllLines(pFile), New String() {})
            If ls_Lines.Any(Function(ls_Line) String.Equals(ls_Line.Split(ControlChars.Tab)(1), ls_Email, StringComparison.OrdinalIgnoreCase)) Then
                Return "An account for " & ls_Email & " already exists."
            End If
            Dim ls_ID As String = (ls_Lines.Length + 1001).ToString
            File.AppendAllText(pFile, String.Join(ControlChars.Tab, ls_ID, ls_Email, fp_Value("strCompanyName"), fp_Value("strFirstName"), fp_Value("strlastName"),
                                                  fp_Value("strAdminUserName"), fp_Value("strCRMID"), Date.UtcNow.ToString("s")) & Environment.NewLine)
            pID = ls_ID
            Return "Account " & ls_ID & " created for " & fp_Value("strCompanyName") & "."
        End SyncLock
    End Function
End Class
