' Wraps a remote SOAP service as a client class built on SoapHttpClientProtocol, plus the
' BQConnection data class that several operations send or return. Each operation has three parts.
' A blocking function passes its arguments to Invoke and casts the reply. A pair of Async methods
' lazily caches a completion callback and calls InvokeAsync. A private handler turns the finished
' call into a typed Completed event. The endpoint comes from application settings in the
' constructor, and the shadowed Url and UseDefaultCredentials properties share one flag so that
' leaving a localhost endpoint can switch default credentials off.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace BQOHostWebServices
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="BQOHostWebServicesSoap", [Namespace]:="http://BillQuickOnlineHost/")>  _
    Partial Public Class BQOHostWebServices
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each of these callback fields stays Nothing until the first Async call of its operation,
        ''' which stores a delegate to the matching handler. Later calls on the same instance reuse
        ''' that delegate instead of allocating a new one.
        ''' </summary>
        Private DBConnectOperationCompleted As System.Threading.SendOrPostCallback
        
        Private DBConnect1OperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetConnectionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SaveSyncSettingsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CreateNewAccountOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getPlanListOperationCompleted As System.Threading.SendOrPostCallback
        
        Private sendTransactionDetailsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetVersionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetAccountDetailIDOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This flag is False only while default credentials were turned on by the constructor for
        ''' a localhost endpoint. It becomes True when the constructor finds a non-local endpoint or
        ''' when a caller assigns UseDefaultCredentials. The Url setter reads it to decide whether
        ''' it may undo the constructor's choice.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Assigning Me.Url here runs the shadowed setter below before the flag has been set either
        ''' way. The branch that follows then fixes the flag for the life of the instance unless a
        ''' caller sets UseDefaultCredentials.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' The endpoint is read from the project's My.Settings entry, so the address used at
            ' run time is whatever that setting holds when the instance is created.
            Me.Url = My.MySettings.Default.BQOWSWebService2012_BQOHostWebServices_BQOHostWebServices
            ' A localhost endpoint on port 1024 or higher gets default credentials, but the flag
            ' stays False. A later switch to a non-local Url can therefore clear them again. For
            ' example, a localhost endpoint on port 8080 leads here, while localhost on port 80
            ' does not.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For any other endpoint, UseDefaultCredentials keeps the base class default.
                ' Marking it explicit means no later Url change will touch it.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Because this property uses Shadows, the credential logic only runs when Url is set
        ''' through a reference typed as this class. A reference typed as the base protocol class
        ''' sets the base property directly.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three tests must hold: the current Url is local, credentials were never set
                ' explicitly, and the new value is not local. Moving from localhost port 8080 to
                ' localhost port 9000 keeps default credentials, but moving to a remote host
                ' clears them. IsLocalFileSystemWebService builds a Uri from value, so a relative
                ' or malformed string throws here and MyBase.Url stays unchanged.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' This writes the base property rather than the shadow, so the flag stays
                    ' False. That matters because the flag records caller intent, not this
                    ' automatic reset.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any assignment counts as explicit, even one that repeats the current value.
                ' After it, the Url setter never changes credentials again for this instance.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Visual Basic backs each event with a hidden delegate field named after it with an Event
        ''' suffix. The completion handlers test those fields to skip raising when nobody is
        ''' listening.
        ''' </summary>
        Public Event DBConnectCompleted As DBConnectCompletedEventHandler
        
        Public Event DBConnect1Completed As DBConnect1CompletedEventHandler
        
        Public Event GetConnectionCompleted As GetConnectionCompletedEventHandler
        
        Public Event SaveSyncSettingsCompleted As SaveSyncSettingsCompletedEventHandler
        
        Public Event CreateNewAccountCompleted As CreateNewAccountCompletedEventHandler
        
        Public Event getPlanListCompleted As getPlanListCompletedEventHandler
        
        Public Event sendTransactionDetailsCompleted As sendTransactionDetailsCompletedEventHandler
        
        Public Event GetVersionCompleted As GetVersionCompletedEventHandler
        
        Public Event GetAccountDetailIDCompleted As GetAccountDetailIDCompletedEventHandler
        
        ''' <summary>
        ''' The SOAP action and the wrapper element names here differ from the method name. The
        ''' request and response XML use those attribute values, and the result element is named by
        ''' the XmlElement attribute on the return type.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://BillQuickOnlineHost/With userName and userPswd", RequestElementName:="With userName and userPswd", RequestNamespace:="http://BillQuickOnlineHost/", ResponseElementName:="With userName and userPswdResponse", ResponseNamespace:="http://BillQuickOnlineHost/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DBConnect(ByVal userName As String, ByVal userPswd As String) As <System.Xml.Serialization.XmlElementAttribute("With userName and userPswdResult")> BQConnection
            ' Invoke serializes the arguments in array order, matching the declared parameters,
            ' and blocks until the reply arrives. Element 0 of the returned array is the
            ' operation's return value. A SOAP fault from the server surfaces as an exception
            ' thrown from Invoke.
            Dim results() As Object = Me.Invoke("DBConnect", New Object() {userName, userPswd})
            Return CType(results(0),BQConnection)
        End Function
        
        ''' <summary>
        ''' Forwards with a Nothing user state, which allows only one outstanding call without a
        ''' distinguishing state object.
        ''' </summary>
        Public Overloads Sub DBConnectAsync(ByVal userName As String, ByVal userPswd As String)
            Me.DBConnectAsync(userName, userPswd, Nothing)
        End Sub
        
        ''' <summary>
        ''' The userState comes back unchanged in the Completed event arguments and is the key
        ''' CancelAsync uses. When several calls run at once on one instance, each needs its own
        ''' state object.
        ''' </summary>
        Public Overloads Sub DBConnectAsync(ByVal userName As String, ByVal userPswd As String, ByVal userState As Object)
            If (Me.DBConnectOperationCompleted Is Nothing) Then
                Me.DBConnectOperationCompleted = AddressOf Me.OnDBConnectOperationCompleted
            End If
            ' InvokeAsync returns at once. The cached callback later runs
            ' OnDBConnectOperationCompleted with an InvokeCompletedEventArgs carrying the results,
            ' any error, the cancelled flag and the user state.
            Me.InvokeAsync("DBConnect", New Object() {userName, userPswd}, Me.DBConnectOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' If no handler is attached when the call finishes, the results and any error are dropped
        ''' without notice. Callers must subscribe to DBConnectCompleted before calling
        ''' DBConnectAsync.
        ''' </summary>
        Private Sub OnDBConnectOperationCompleted(ByVal arg As Object)
            If (Not (Me.DBConnectCompletedEvent) Is Nothing) Then
                ' The callback parameter is typed Object, so it is cast to the protocol's
                ' InvokeCompletedEventArgs to reach the raw results array and status.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DBConnectCompleted(Me, New DBConnectCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This second DBConnect overload shares its Visual Basic name with the first. MessageName
        ''' DBConnect1 gives it a separate identity, and the string passed to Invoke and InvokeAsync
        ''' must use that message name rather than DBConnect.
        ''' </summary>
        <System.Web.Services.WebMethodAttribute(MessageName:="DBConnect1"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://BillQuickOnlineHost/With userName, userPswd and checkUserType", RequestElementName:="With userName, userPswd and checkUserType", RequestNamespace:="http://BillQuickOnlineHost/", ResponseElementName:="With userName, userPswd and checkUserTypeResponse", ResponseNamespace:="http://BillQuickOnlineHost/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DBConnect(ByVal userName As String, ByVal userPswd As String, ByVal checkUserType As Boolean) As <System.Xml.Serialization.XmlElementAttribute("With userName, userPswd and checkUserTypeResult")> BQConnection
            ' The Boolean checkUserType is sent as a third wrapped element after the two strings.
            ' Reordering this array would misalign it with the declared parameters that the SOAP
            ' message is built from.
            Dim results() As Object = Me.Invoke("DBConnect1", New Object() {userName, userPswd, checkUserType})
            Return CType(results(0),BQConnection)
        End Function
        
        ''' <summary>
        ''' Kept as a separately named Async method because both DBConnect overloads would otherwise
        ''' need Async overloads that differ only by the Boolean parameter.
        ''' </summary>
        Public Overloads Sub DBConnect1Async(ByVal userName As String, ByVal userPswd As String, ByVal checkUserType As Boolean)
            Me.DBConnect1Async(userName, userPswd, checkUserType, Nothing)
        End Sub
        
        Public Overloads Sub DBConnect1Async(ByVal userName As String, ByVal userPswd As String, ByVal checkUserType As Boolean, ByVal userState As Object)
            If (Me.DBConnect1OperationCompleted Is Nothing) Then
                Me.DBConnect1OperationCompleted = AddressOf Me.OnDBConnect1OperationCompleted
            End If
            Me.InvokeAsync("DBConnect1", New Object() {userName, userPswd, checkUserType}, Me.DBConnect1OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Mirrors the first DBConnect handler but raises DBConnect1Completed. Subscribers of
        ''' DBConnectCompleted are not notified for calls made through DBConnect1Async.
        ''' </summary>
        Private Sub OnDBConnect1OperationCompleted(ByVal arg As Object)
            If (Not (Me.DBConnect1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DBConnect1Completed(Me, New DBConnect1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes a single string and returns a BQConnection built by XML deserialization from the
        ''' response element. When the reply lacks that element, the CType on element 0 passes
        ''' Nothing through to the caller.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://BillQuickOnlineHost/GetConnection", RequestNamespace:="http://BillQuickOnlineHost/", ResponseNamespace:="http://BillQuickOnlineHost/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetConnection(ByVal dbFileName As String) As BQConnection
            Dim results() As Object = Me.Invoke("GetConnection", New Object() {dbFileName})
            Return CType(results(0),BQConnection)
        End Function
        
        Public Overloads Sub GetConnectionAsync(ByVal dbFileName As String)
            Me.GetConnectionAsync(dbFileName, Nothing)
        End Sub
        
        ''' <summary>
        ''' Shares the same pattern as the other Async methods. The callback field is specific to
        ''' GetConnection, so its completions never raise another operation's event.
        ''' </summary>
        Public Overloads Sub GetConnectionAsync(ByVal dbFileName As String, ByVal userState As Object)
            If (Me.GetConnectionOperationCompleted Is Nothing) Then
                Me.GetConnectionOperationCompleted = AddressOf Me.OnGetConnectionOperationCompleted
            End If
            Me.InvokeAsync("GetConnection", New Object() {dbFileName}, Me.GetConnectionOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetConnectionOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetConnectionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetConnectionCompleted(Me, New GetConnectionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The con argument is serialized as a whole BQConnection, with every public read/write
        ''' property written as an element. The three strings follow it in the order declared here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://BillQuickOnlineHost/SaveSyncSettings", RequestNamespace:="http://BillQuickOnlineHost/", ResponseNamespace:="http://BillQuickOnlineHost/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SaveSyncSettings(ByVal con As BQConnection, ByVal strStartTime As String, ByVal strEndTime As String, ByVal strIPAddress As String) As Boolean
            Dim results() As Object = Me.Invoke("SaveSyncSettings", New Object() {con, strStartTime, strEndTime, strIPAddress})
            ' The reply is a Boolean. If element 0 were Nothing, CType would yield False, which a
            ' caller could not tell apart from an explicit False reply.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub SaveSyncSettingsAsync(ByVal con As BQConnection, ByVal strStartTime As String, ByVal strEndTime As String, ByVal strIPAddress As String)
            Me.SaveSyncSettingsAsync(con, strStartTime, strEndTime, strIPAddress, Nothing)
        End Sub
        
        ''' <summary>
        ''' The BQConnection reference is captured in the argument array when InvokeAsync is called.
        ''' Serialization happens within the call, so changes made to the object afterwards should
        ''' not be relied on to reach the server.
        ''' </summary>
        Public Overloads Sub SaveSyncSettingsAsync(ByVal con As BQConnection, ByVal strStartTime As String, ByVal strEndTime As String, ByVal strIPAddress As String, ByVal userState As Object)
            If (Me.SaveSyncSettingsOperationCompleted Is Nothing) Then
                Me.SaveSyncSettingsOperationCompleted = AddressOf Me.OnSaveSyncSettingsOperationCompleted
            End If
            Me.InvokeAsync("SaveSyncSettings", New Object() {con, strStartTime, strEndTime, strIPAddress}, Me.SaveSyncSettingsOperationCompleted, userState)
        End Sub
        
        Private Sub OnSaveSyncSettingsOperationCompleted(ByVal arg As Object)
            If (Not (Me.SaveSyncSettingsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SaveSyncSettingsCompleted(Me, New SaveSyncSettingsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' strActID is ByRef, so it is sent in the request and its value from the reply is written
        ''' back to the caller's variable. The result string is returned separately.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://BillQuickOnlineHost/CreateNewAccount", RequestNamespace:="http://BillQuickOnlineHost/", ResponseNamespace:="http://BillQuickOnlineHost/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CreateNewAccount(ByVal strCRMID As String, ByVal strEmail As String, ByVal strFirstName As String, ByVal strlastName As String, ByVal strCompanyName As String, ByVal strPhone As String, ByVal strCountryName As String, ByVal strIndustryName As String, ByVal strAdminUserName As String, ByVal strAdminPassword As String, ByRef strActID As String) As String
            Dim results() As Object = Me.Invoke("CreateNewAccount", New Object() {strCRMID, strEmail, strFirstName, strlastName, strCompanyName, strPhone, strCountryName, strIndustryName, strAdminUserName, strAdminPassword, strActID})
            ' Invoke returns the return value first, then ByRef values in declaration order. This
            ' index must be 1 because strActID is the only ByRef parameter. The write-back happens
            ' before the return, so the caller's variable is updated even if the return value is
            ' ignored.
            strActID = CType(results(1),String)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The Async versions take strActID ByVal, so the caller's variable is never updated. The
        ''' value returned by the server is only reachable through the results carried by
        ''' CreateNewAccountCompleted.
        ''' </summary>
        Public Overloads Sub CreateNewAccountAsync(ByVal strCRMID As String, ByVal strEmail As String, ByVal strFirstName As String, ByVal strlastName As String, ByVal strCompanyName As String, ByVal strPhone As String, ByVal strCountryName As String, ByVal strIndustryName As String, ByVal strAdminUserName As String, ByVal strAdminPassword As String, ByVal strActID As String)
            Me.CreateNewAccountAsync(strCRMID, strEmail, strFirstName, strlastName, strCompanyName, strPhone, strCountryName, strIndustryName, strAdminUserName, strAdminPassword, strActID, Nothing)
        End Sub
        
        Public Overloads Sub CreateNewAccountAsync(ByVal strCRMID As String, ByVal strEmail As String, ByVal strFirstName As String, ByVal strlastName As String, ByVal strCompanyName As String, ByVal strPhone As String, ByVal strCountryName As String, ByVal strIndustryName As String, ByVal strAdminUserName As String, ByVal strAdminPassword As String, ByVal strActID As String, ByVal userState As Object)
            If (Me.CreateNewAccountOperationCompleted Is Nothing) Then
                Me.CreateNewAccountOperationCompleted = AddressOf Me.OnCreateNewAccountOperationCompleted
            End If
            Me.InvokeAsync("CreateNewAccount", New Object() {strCRMID, strEmail, strFirstName, strlastName, strCompanyName, strPhone, strCountryName, strIndustryName, strAdminUserName, strAdminPassword, strActID}, Me.CreateNewAccountOperationCompleted, userState)
        End Sub
        
        Private Sub OnCreateNewAccountOperationCompleted(ByVal arg As Object)
            If (Not (Me.CreateNewAccountCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CreateNewAccountCompleted(Me, New CreateNewAccountCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://BillQuickOnlineHost/getPlanList", RequestNamespace:="http://BillQuickOnlineHost/", ResponseNamespace:="http://BillQuickOnlineHost/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getPlanList() As BQOHostListObject()
            ' New Object(-1) {} creates a zero-length array, because Visual Basic array bounds are
            ' upper bounds. The request therefore carries an empty wrapper element with no
            ' parameters.
            Dim results() As Object = Me.Invoke("getPlanList", New Object(-1) {})
            ' The cast targets an array of BQOHostListObject, whose members are defined elsewhere.
            ' Callers should allow for Nothing when the response holds no list element.
            Return CType(results(0),BQOHostListObject())
        End Function
        
        Public Overloads Sub getPlanListAsync()
            Me.getPlanListAsync(Nothing)
        End Sub
        
        Public Overloads Sub getPlanListAsync(ByVal userState As Object)
            If (Me.getPlanListOperationCompleted Is Nothing) Then
                Me.getPlanListOperationCompleted = AddressOf Me.OngetPlanListOperationCompleted
            End If
            Me.InvokeAsync("getPlanList", New Object(-1) {}, Me.getPlanListOperationCompleted, userState)
        End Sub
        
        Private Sub OngetPlanListOperationCompleted(ByVal arg As Object)
            If (Not (Me.getPlanListCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getPlanListCompleted(Me, New getPlanListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' BillingAddress and CreditCard are string arrays, and the serializer writes each as a
        ''' wrapped sequence of elements. Both Integer parameters are sent as XML numbers, and all
        ''' other values go as strings or a Boolean, unchanged by this method.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://BillQuickOnlineHost/sendTransactionDetails", RequestNamespace:="http://BillQuickOnlineHost/", ResponseNamespace:="http://BillQuickOnlineHost/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function sendTransactionDetails(ByVal EmailID As String, ByVal CompanyName As String, ByVal ContactName As String, ByVal BillingAddress() As String, ByVal CreditCard() As String, ByVal TransactionDate As String, ByVal TransactionAmount As String, ByVal ProductCode As String, ByVal NumofLicUser As Integer, ByVal TransactionType As String, ByVal strAdminUserName As String, ByVal strAdminPassword As String, ByVal sendEmail As Boolean, ByVal ExpirationDate As String, ByVal TransactionSource As Integer) As String
            ' The fifteen arguments must stay in exactly this order. The array is matched to the
            ' declared parameters by position, not by name.
            Dim results() As Object = Me.Invoke("sendTransactionDetails", New Object() {EmailID, CompanyName, ContactName, BillingAddress, CreditCard, TransactionDate, TransactionAmount, ProductCode, NumofLicUser, TransactionType, strAdminUserName, strAdminPassword, sendEmail, ExpirationDate, TransactionSource})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub sendTransactionDetailsAsync(ByVal EmailID As String, ByVal CompanyName As String, ByVal ContactName As String, ByVal BillingAddress() As String, ByVal CreditCard() As String, ByVal TransactionDate As String, ByVal TransactionAmount As String, ByVal ProductCode As String, ByVal NumofLicUser As Integer, ByVal TransactionType As String, ByVal strAdminUserName As String, ByVal strAdminPassword As String, ByVal sendEmail As Boolean, ByVal ExpirationDate As String, ByVal TransactionSource As Integer)
            Me.sendTransactionDetailsAsync(EmailID, CompanyName, ContactName, BillingAddress, CreditCard, TransactionDate, TransactionAmount, ProductCode, NumofLicUser, TransactionType, strAdminUserName, strAdminPassword, sendEmail, ExpirationDate, TransactionSource, Nothing)
        End Sub
        
        ''' <summary>
        ''' The same fifteen values are copied into a new array for InvokeAsync. The final userState
        ''' is not part of the SOAP message; it is only handed back in the completion event.
        ''' </summary>
        Public Overloads Sub sendTransactionDetailsAsync(ByVal EmailID As String, ByVal CompanyName As String, ByVal ContactName As String, ByVal BillingAddress() As String, ByVal CreditCard() As String, ByVal TransactionDate As String, ByVal TransactionAmount As String, ByVal ProductCode As String, ByVal NumofLicUser As Integer, ByVal TransactionType As String, ByVal strAdminUserName As String, ByVal strAdminPassword As String, ByVal sendEmail As Boolean, ByVal ExpirationDate As String, ByVal TransactionSource As Integer, ByVal userState As Object)
            If (Me.sendTransactionDetailsOperationCompleted Is Nothing) Then
                Me.sendTransactionDetailsOperationCompleted = AddressOf Me.OnsendTransactionDetailsOperationCompleted
            End If
            Me.InvokeAsync("sendTransactionDetails", New Object() {EmailID, CompanyName, ContactName, BillingAddress, CreditCard, TransactionDate, TransactionAmount, ProductCode, NumofLicUser, TransactionType, strAdminUserName, strAdminPassword, sendEmail, ExpirationDate, TransactionSource}, Me.sendTransactionDetailsOperationCompleted, userState)
        End Sub
        
        Private Sub OnsendTransactionDetailsOperationCompleted(ByVal arg As Object)
            If (Not (Me.sendTransactionDetailsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent sendTransactionDetailsCompleted(Me, New sendTransactionDetailsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends an empty request and returns element 0 as a string. Its result is independent of
        ''' the Version property carried inside BQConnection replies.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://BillQuickOnlineHost/GetVersion", RequestNamespace:="http://BillQuickOnlineHost/", ResponseNamespace:="http://BillQuickOnlineHost/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetVersion() As String
            Dim results() As Object = Me.Invoke("GetVersion", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetVersionAsync()
            Me.GetVersionAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' With no arguments, the userState is the only way to tell apart overlapping GetVersion
        ''' calls made on the same instance.
        ''' </summary>
        Public Overloads Sub GetVersionAsync(ByVal userState As Object)
            If (Me.GetVersionOperationCompleted Is Nothing) Then
                Me.GetVersionOperationCompleted = AddressOf Me.OnGetVersionOperationCompleted
            End If
            Me.InvokeAsync("GetVersion", New Object(-1) {}, Me.GetVersionOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetVersionOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetVersionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetVersionCompleted(Me, New GetVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Unlike CreateNewAccount, actID is passed ByVal here, so only the returned string carries
        ''' data back from the server.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://BillQuickOnlineHost/GetAccountDetailID", RequestNamespace:="http://BillQuickOnlineHost/", ResponseNamespace:="http://BillQuickOnlineHost/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAccountDetailID(ByVal EmailID As String, ByVal CompanyName As String, ByVal actID As String) As String
            Dim results() As Object = Me.Invoke("GetAccountDetailID", New Object() {EmailID, CompanyName, actID})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetAccountDetailIDAsync(ByVal EmailID As String, ByVal CompanyName As String, ByVal actID As String)
            Me.GetAccountDetailIDAsync(EmailID, CompanyName, actID, Nothing)
        End Sub
        
        Public Overloads Sub GetAccountDetailIDAsync(ByVal EmailID As String, ByVal CompanyName As String, ByVal actID As String, ByVal userState As Object)
            If (Me.GetAccountDetailIDOperationCompleted Is Nothing) Then
                Me.GetAccountDetailIDOperationCompleted = AddressOf Me.OnGetAccountDetailIDOperationCompleted
            End If
            Me.InvokeAsync("GetAccountDetailID", New Object() {EmailID, CompanyName, actID}, Me.GetAccountDetailIDOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' The last of the per-operation handlers. Together with the eight above it, each one
        ''' raises only its own event and leaves unrelated subscribers untouched.
        ''' </summary>
        Private Sub OnGetAccountDetailIDOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetAccountDetailIDCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetAccountDetailIDCompleted(Me, New GetAccountDetailIDCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Passes the user state straight to the base class, which stops the pending call
        ''' registered under that state. The matching Completed event still fires, with Cancelled
        ''' set to True, if a handler is attached.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Returns True only when the host text equals localhost, ignoring case, and the port is
        ''' 1024 or above. Localhost on port 8080 gives True, while localhost on port 80 gives
        ''' False. A numeric loopback address also gives False, because the host is compared as
        ''' text.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A Nothing URL returns False before any Uri is built, so the Url setter treats it as
            ' non-local.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' The Uri constructor needs an absolute URI, so a relative or malformed string throws
            ' here. The exception propagates out of both the constructor and the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.17929"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://BillQuickOnlineHost/")>  _
    Partial Public Class BQConnection
        
        ''' <summary>
        ''' Each private field backs one public property below. XmlSerializer reads and writes only
        ''' those public properties, so the element names in the SOAP XML follow the property names.
        ''' </summary>
        Private dBUserIDField As String
        
        Private dBPasswordField As String
        
        Private connectionStringField As String
        
        Private dbFileField As String
        
        Private serverField As String
        
        Private messageField As String
        
        Private companyNameField As String
        
        Private accountIDField As String
        
        ''' <summary>
        ''' A Boolean backing field starts as False, so an instance created without setting
        ''' HasMultipleDB reports False.
        ''' </summary>
        Private hasMultipleDBField As Boolean
        
        Private epField As String
        
        Private versionField As String
        
        ''' <summary>
        ''' Like every property of this class, DBUserID stores and returns its value with no
        ''' validation or conversion. What the server sent, or the caller assigned, is exactly what
        ''' SaveSyncSettings sends back out.
        ''' </summary>
        Public Property DBUserID() As String
            Get
                Return Me.dBUserIDField
            End Get
            Set
                Me.dBUserIDField = value
            End Set
        End Property
        
        Public Property DBPassword() As String
            Get
                Return Me.dBPasswordField
            End Get
            Set
                Me.dBPasswordField = value
            End Set
        End Property
        
        ''' <summary>
        ''' ConnectionString is just another string field here. Nothing in this class builds it from
        ''' the Server, DbFile or credential properties, or keeps it in step with them.
        ''' </summary>
        Public Property ConnectionString() As String
            Get
                Return Me.connectionStringField
            End Get
            Set
                Me.connectionStringField = value
            End Set
        End Property
        
        Public Property DbFile() As String
            Get
                Return Me.dbFileField
            End Get
            Set
                Me.dbFileField = value
            End Set
        End Property
        
        Public Property Server() As String
            Get
                Return Me.serverField
            End Get
            Set
                Me.serverField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Message is carried alongside the connection fields in the same object. Callers read it
        ''' from the BQConnection returned by DBConnect or GetConnection.
        ''' </summary>
        Public Property Message() As String
            Get
                Return Me.messageField
            End Get
            Set
                Me.messageField = value
            End Set
        End Property
        
        Public Property CompanyName() As String
            Get
                Return Me.companyNameField
            End Get
            Set
                Me.companyNameField = value
            End Set
        End Property
        
        Public Property AccountID() As String
            Get
                Return Me.accountIDField
            End Get
            Set
                Me.accountIDField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Serialized as an XML Boolean element. It is the only non-string property, so it always
        ''' has a value even when the others are Nothing.
        ''' </summary>
        Public Property HasMultipleDB() As Boolean
            Get
                Return Me.hasMultipleDBField
            End Get
            Set
                Me.hasMultipleDBField = value
            End Set
        End Property
        
        ''' <summary>
        ''' A plain string pass-through like the other properties, serialized under the element name
        ''' EP.
        ''' </summary>
        Public Property EP() As String
            Get
                Return Me.epField
            End Get
            Set
                Me.epField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Last member of the class. Like the others, it has no side effects, so the order in which
        ''' callers set these properties does not matter.
        ''' </summary>
        Public Property Version() As String
            Get
                Return Me.versionField
            End Get
            Set
                Me.versionField = value
            End Set
        End Property
    End Class
    
End Namespace
