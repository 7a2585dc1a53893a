' A SOAP client proxy for a remote service with six operations: three that return connection
' details, one that saves sync settings, one that creates an account and one that sends
' transaction details. Each operation has a blocking method that calls Invoke and casts the reply
' array. Each also has an Async pair that calls InvokeAsync with a completion callback. That
' callback wraps the reply in a typed event-args class and raises the matching event. BQConnection
' carries connection data in both directions. The constructor and the shadowed Url and
' UseDefaultCredentials properties share one flag that decides whether changing the endpoint also
' turns default credentials off.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace BQOHost2011WebServices
    
    ''' <summary>
    ''' The proxy type. The binding attribute ties every SOAP method below to one binding name and
    ''' XML namespace, so the request element names and actions set on each method must match what
    ''' the server expects.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="BQOHost2011WebServicesSoap", [Namespace]:="http://BillQuickOnlineHost/")>  _
    Public Class BQOHost2011WebServices
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callbacks, one per operation. Each stays Nothing until the first Async call
        ''' for its operation creates it, and later calls reuse the same delegate.
        ''' </summary>
        Private DBConnectOperationCompleted As System.Threading.SendOrPostCallback
        
        Private DBConnect1OperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetConnectionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SaveSyncSettingsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CreateNewAccountOperationCompleted As System.Threading.SendOrPostCallback
        
        Private sendTransactionDetailsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once default credentials are no longer under automatic control. That happens when
        ''' the caller sets UseDefaultCredentials, or when the constructor finds a non-local
        ''' endpoint. While it is False, the Url setter may switch credentials off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Takes the endpoint from application settings, then decides the credential mode from it.
        ''' For example, a URL with host localhost and port 8080 counts as local, so default
        ''' credentials are turned on.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' This goes through the shadowed Url setter. The base Url is not yet a local endpoint
            ' here, so the setter leaves credentials as they are.
            Me.Url = Global.BQOWSWebService.My.MySettings.Default.BQOWSWebService_BQOHost2011WebServices_BQOHost2011WebServices
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' The shadowed setter sets the flag to True as a side effect, so the next line
                ' must follow it to put the flag back to False. Otherwise a later move to a remote
                ' Url would keep default credentials on.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A non-local endpoint at startup means later Url changes never touch
                ' UseDefaultCredentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Hides the base Url so that moving from a local endpoint to a non-local one drops default
        ''' credentials that the constructor turned on automatically.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold. The current endpoint is local, credentials were
                ' never set by hand, and the new value is not local. For example, moving from
                ' localhost:8080 to any other host turns credentials off, but moving from
                ' localhost:8080 to localhost:9090 leaves them on.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly, so the flag stays False and a later
                    ' switch back to local is still handled automatically.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Hides the base property so that any assignment by a caller, True or False, marks the
        ''' setting as explicit and stops the Url setter from overriding it.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised only from the matching completion callback, on the context that InvokeAsync
        ''' captured. A handler must be attached before the Async call, or the result is dropped.
        ''' </summary>
        Public Event DBConnectCompleted As DBConnectCompletedEventHandler
        
        Public Event DBConnect1Completed As DBConnect1CompletedEventHandler
        
        Public Event GetConnectionCompleted As GetConnectionCompletedEventHandler
        
        Public Event SaveSyncSettingsCompleted As SaveSyncSettingsCompletedEventHandler
        
        Public Event CreateNewAccountCompleted As CreateNewAccountCompletedEventHandler
        
        Public Event sendTransactionDetailsCompleted As sendTransactionDetailsCompletedEventHandler
        
        ''' <summary>
        ''' The blocking form. The attributes set the request and response element names and the
        ''' SOAP action, and the return value is read from the element named on the return type.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://BillQuickOnlineHost/With userName and userPswd", RequestElementName:="With userName and userPswd", RequestNamespace:="http://BillQuickOnlineHost/", ResponseElementName:="With userName and userPswdResponse", ResponseNamespace:="http://BillQuickOnlineHost/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DBConnect(ByVal userName As String, ByVal userPswd As String) As <System.Xml.Serialization.XmlElementAttribute("With userName and userPswdResult")> BQConnection
            ' The string passed to Invoke names this method so its SOAP metadata can be found. The
            ' array items must follow the parameter order.
            Dim results() As Object = Me.Invoke("DBConnect", New Object() {userName, userPswd})
            ' The first reply item is the deserialized return value. Invoke throws for SOAP faults
            ' and transport errors, so this line runs only after a reply arrives.
            Return CType(results(0),BQConnection)
        End Function
        
        ''' <summary>
        ''' The same as the overload below with no user state.
        ''' </summary>
        Public Overloads Sub DBConnectAsync(ByVal userName As String, ByVal userPswd As String)
            Me.DBConnectAsync(userName, userPswd, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts the call without blocking. userState comes back in the event args and is the key
        ''' that CancelAsync uses to pick this call.
        ''' </summary>
        Public Overloads Sub DBConnectAsync(ByVal userName As String, ByVal userPswd As String, ByVal userState As Object)
            ' Creates the callback lazily on first use and keeps it for every later call.
            If (Me.DBConnectOperationCompleted Is Nothing) Then
                Me.DBConnectOperationCompleted = AddressOf Me.OnDBConnectOperationCompleted
            End If
            Me.InvokeAsync("DBConnect", New Object() {userName, userPswd}, Me.DBConnectOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when InvokeAsync finishes, whether it succeeded, failed or was cancelled. It turns
        ''' the general completion args into the typed class for this operation.
        ''' </summary>
        Private Sub OnDBConnectOperationCompleted(ByVal arg As Object)
            ' Tests the event's hidden backing field, so nothing is built or raised when no
            ' handler is attached.
            If (Not (Me.DBConnectCompletedEvent) Is Nothing) Then
                ' InvokeAsync passes its state to the callback as InvokeCompletedEventArgs, so
                ' this cast matches what the base class supplies.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DBConnectCompleted(Me, New DBConnectCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The MessageName sets this overload apart from the two-argument DBConnect. Invoke and
        ''' InvokeAsync therefore pass "DBConnect1" to reach this method's SOAP metadata.
        ''' </summary>
        <System.Web.Services.WebMethodAttribute(MessageName:="DBConnect1"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://BillQuickOnlineHost/With userName, userPswd and checkUserType", RequestElementName:="With userName, userPswd and checkUserType", RequestNamespace:="http://BillQuickOnlineHost/", ResponseElementName:="With userName, userPswd and checkUserTypeResponse", ResponseNamespace:="http://BillQuickOnlineHost/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DBConnect(ByVal userName As String, ByVal userPswd As String, ByVal checkUserType As Boolean) As <System.Xml.Serialization.XmlElementAttribute("With userName, userPswd and checkUserTypeResult")> BQConnection
            ' The Boolean is serialized as the third child of the wrapped request element.
            Dim results() As Object = Me.Invoke("DBConnect1", New Object() {userName, userPswd, checkUserType})
            Return CType(results(0),BQConnection)
        End Function
        
        Public Overloads Sub DBConnect1Async(ByVal userName As String, ByVal userPswd As String, ByVal checkUserType As Boolean)
            Me.DBConnect1Async(userName, userPswd, checkUserType, Nothing)
        End Sub
        
        ''' <summary>
        ''' Async calls use the message name, since the base class finds the method by that name.
        ''' </summary>
        Public Overloads Sub DBConnect1Async(ByVal userName As String, ByVal userPswd As String, ByVal checkUserType As Boolean, ByVal userState As Object)
            If (Me.DBConnect1OperationCompleted Is Nothing) Then
                Me.DBConnect1OperationCompleted = AddressOf Me.OnDBConnect1OperationCompleted
            End If
            Me.InvokeAsync("DBConnect1", New Object() {userName, userPswd, checkUserType}, Me.DBConnect1OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' The same pattern as the DBConnect callback, but it builds DBConnect1CompletedEventArgs.
        ''' </summary>
        Private Sub OnDBConnect1OperationCompleted(ByVal arg As Object)
            If (Not (Me.DBConnect1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DBConnect1Completed(Me, New DBConnect1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Uses the default element names, so the request element is GetConnection, with one child
        ''' for the file name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://BillQuickOnlineHost/GetConnection", RequestNamespace:="http://BillQuickOnlineHost/", ResponseNamespace:="http://BillQuickOnlineHost/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetConnection(ByVal dbFileName As String) As BQConnection
            ' Sends only the file name and casts the first reply item to BQConnection.
            Dim results() As Object = Me.Invoke("GetConnection", New Object() {dbFileName})
            Return CType(results(0),BQConnection)
        End Function
        
        Public Overloads Sub GetConnectionAsync(ByVal dbFileName As String)
            Me.GetConnectionAsync(dbFileName, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts the call without blocking. The reply reaches GetConnectionCompleted through the
        ''' callback created here on first use.
        ''' </summary>
        Public Overloads Sub GetConnectionAsync(ByVal dbFileName As String, ByVal userState As Object)
            If (Me.GetConnectionOperationCompleted Is Nothing) Then
                Me.GetConnectionOperationCompleted = AddressOf Me.OnGetConnectionOperationCompleted
            End If
            Me.InvokeAsync("GetConnection", New Object() {dbFileName}, Me.GetConnectionOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises GetConnectionCompleted only when a handler is attached.
        ''' </summary>
        Private Sub OnGetConnectionOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetConnectionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetConnectionCompleted(Me, New GetConnectionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends a whole BQConnection as the first argument, so every public property of that
        ''' object is serialized into the request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://BillQuickOnlineHost/SaveSyncSettings", RequestNamespace:="http://BillQuickOnlineHost/", ResponseNamespace:="http://BillQuickOnlineHost/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SaveSyncSettings(ByVal con As BQConnection, ByVal strStartTime As String, ByVal strEndTime As String, ByVal strIPAddress As String) As Boolean
            ' The reply item is unboxed to Boolean.
            Dim results() As Object = Me.Invoke("SaveSyncSettings", New Object() {con, strStartTime, strEndTime, strIPAddress})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub SaveSyncSettingsAsync(ByVal con As BQConnection, ByVal strStartTime As String, ByVal strEndTime As String, ByVal strIPAddress As String)
            Me.SaveSyncSettingsAsync(con, strStartTime, strEndTime, strIPAddress, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts the call without blocking. The Boolean result is read later through
        ''' SaveSyncSettingsCompletedEventArgs.Result.
        ''' </summary>
        Public Overloads Sub SaveSyncSettingsAsync(ByVal con As BQConnection, ByVal strStartTime As String, ByVal strEndTime As String, ByVal strIPAddress As String, ByVal userState As Object)
            If (Me.SaveSyncSettingsOperationCompleted Is Nothing) Then
                Me.SaveSyncSettingsOperationCompleted = AddressOf Me.OnSaveSyncSettingsOperationCompleted
            End If
            Me.InvokeAsync("SaveSyncSettings", New Object() {con, strStartTime, strEndTime, strIPAddress}, Me.SaveSyncSettingsOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises SaveSyncSettingsCompleted only when a handler is attached.
        ''' </summary>
        Private Sub OnSaveSyncSettingsOperationCompleted(ByVal arg As Object)
            If (Not (Me.SaveSyncSettingsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SaveSyncSettingsCompleted(Me, New SaveSyncSettingsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The last parameter is ByRef, so it is both sent in the request and read back from the
        ''' reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://BillQuickOnlineHost/CreateNewAccount", RequestNamespace:="http://BillQuickOnlineHost/", ResponseNamespace:="http://BillQuickOnlineHost/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CreateNewAccount(ByVal strCRMID As String, ByVal strEmail As String, ByVal strFirstName As String, ByVal strlastName As String, ByVal strCompanyName As String, ByVal strPhone As String, ByVal strCountryName As String, ByVal strIndustryName As String, ByVal strAdminUserName As String, ByVal strAdminPassword As String, ByRef strActID As String) As String
            ' The current strActID is sent as the eleventh argument.
            Dim results() As Object = Me.Invoke("CreateNewAccount", New Object() {strCRMID, strEmail, strFirstName, strlastName, strCompanyName, strPhone, strCountryName, strIndustryName, strAdminUserName, strAdminPassword, strActID})
            ' The reply array holds the return value at index 0 and the updated strActID at index
            ' 1. The ByRef parameter is overwritten before the return value is handed back.
            strActID = CType(results(1),String)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' strActID is ByVal here because an async call cannot write back to a caller's variable.
        ''' The updated value is read from the strActID property of the event args.
        ''' </summary>
        Public Overloads Sub CreateNewAccountAsync(ByVal strCRMID As String, ByVal strEmail As String, ByVal strFirstName As String, ByVal strlastName As String, ByVal strCompanyName As String, ByVal strPhone As String, ByVal strCountryName As String, ByVal strIndustryName As String, ByVal strAdminUserName As String, ByVal strAdminPassword As String, ByVal strActID As String)
            Me.CreateNewAccountAsync(strCRMID, strEmail, strFirstName, strlastName, strCompanyName, strPhone, strCountryName, strIndustryName, strAdminUserName, strAdminPassword, strActID, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts the call without blocking. The same eleven values as the blocking form are sent,
        ''' in the same order.
        ''' </summary>
        Public Overloads Sub CreateNewAccountAsync(ByVal strCRMID As String, ByVal strEmail As String, ByVal strFirstName As String, ByVal strlastName As String, ByVal strCompanyName As String, ByVal strPhone As String, ByVal strCountryName As String, ByVal strIndustryName As String, ByVal strAdminUserName As String, ByVal strAdminPassword As String, ByVal strActID As String, ByVal userState As Object)
            If (Me.CreateNewAccountOperationCompleted Is Nothing) Then
                Me.CreateNewAccountOperationCompleted = AddressOf Me.OnCreateNewAccountOperationCompleted
            End If
            Me.InvokeAsync("CreateNewAccount", New Object() {strCRMID, strEmail, strFirstName, strlastName, strCompanyName, strPhone, strCountryName, strIndustryName, strAdminUserName, strAdminPassword, strActID}, Me.CreateNewAccountOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises CreateNewAccountCompleted only when a handler is attached. The event args expose
        ''' both reply items.
        ''' </summary>
        Private Sub OnCreateNewAccountOperationCompleted(ByVal arg As Object)
            If (Not (Me.CreateNewAccountCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CreateNewAccountCompleted(Me, New CreateNewAccountCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Two parameters are string arrays, and each is serialized as a repeated child element.
        ''' The count parameter is sent as an integer and the flag as a Boolean.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://BillQuickOnlineHost/sendTransactionDetails", RequestNamespace:="http://BillQuickOnlineHost/", ResponseNamespace:="http://BillQuickOnlineHost/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function sendTransactionDetails(ByVal EmailID As String, ByVal CompanyName As String, ByVal ContactName As String, ByVal BillingAddress() As String, ByVal SameAsProfile As String, ByVal CreditCard() As String, ByVal TransactionDate As String, ByVal TransactionAmount As String, ByVal ProductCode As String, ByVal NumofLicUser As Integer, ByVal TransactionType As String, ByVal strAdminUserName As String, ByVal strAdminPassword As String, ByVal sendEmail As Boolean) As String
            ' Fourteen arguments in declaration order. Reordering the parameters without changing
            ' this array would send values under the wrong element names.
            Dim results() As Object = Me.Invoke("sendTransactionDetails", New Object() {EmailID, CompanyName, ContactName, BillingAddress, SameAsProfile, CreditCard, TransactionDate, TransactionAmount, ProductCode, NumofLicUser, TransactionType, strAdminUserName, strAdminPassword, sendEmail})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub sendTransactionDetailsAsync(ByVal EmailID As String, ByVal CompanyName As String, ByVal ContactName As String, ByVal BillingAddress() As String, ByVal SameAsProfile As String, ByVal CreditCard() As String, ByVal TransactionDate As String, ByVal TransactionAmount As String, ByVal ProductCode As String, ByVal NumofLicUser As Integer, ByVal TransactionType As String, ByVal strAdminUserName As String, ByVal strAdminPassword As String, ByVal sendEmail As Boolean)
            Me.sendTransactionDetailsAsync(EmailID, CompanyName, ContactName, BillingAddress, SameAsProfile, CreditCard, TransactionDate, TransactionAmount, ProductCode, NumofLicUser, TransactionType, strAdminUserName, strAdminPassword, sendEmail, Nothing)
        End Sub
        
        ''' <summary>
        ''' Sends the same fourteen values as the blocking form, with the user state added for
        ''' matching and cancelling.
        ''' </summary>
        Public Overloads Sub sendTransactionDetailsAsync(ByVal EmailID As String, ByVal CompanyName As String, ByVal ContactName As String, ByVal BillingAddress() As String, ByVal SameAsProfile As String, ByVal CreditCard() As String, ByVal TransactionDate As String, ByVal TransactionAmount As String, ByVal ProductCode As String, ByVal NumofLicUser As Integer, ByVal TransactionType As String, ByVal strAdminUserName As String, ByVal strAdminPassword As String, ByVal sendEmail As Boolean, ByVal userState As Object)
            If (Me.sendTransactionDetailsOperationCompleted Is Nothing) Then
                Me.sendTransactionDetailsOperationCompleted = AddressOf Me.OnsendTransactionDetailsOperationCompleted
            End If
            Me.InvokeAsync("sendTransactionDetails", New Object() {EmailID, CompanyName, ContactName, BillingAddress, SameAsProfile, CreditCard, TransactionDate, TransactionAmount, ProductCode, NumofLicUser, TransactionType, strAdminUserName, strAdminPassword, sendEmail}, Me.sendTransactionDetailsOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises sendTransactionDetailsCompleted only when a handler is attached.
        ''' </summary>
        Private Sub OnsendTransactionDetailsOperationCompleted(ByVal arg As Object)
            If (Not (Me.sendTransactionDetailsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent sendTransactionDetailsCompleted(Me, New sendTransactionDetailsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Passes straight to the base class, which cancels the pending call whose user state
        ''' matches. That call's completed event then reports Cancelled, and reading Result throws.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether an endpoint counts as local. The host must be the text localhost,
        ''' ignoring case, and the port must be 1024 or higher.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing and String.Empty return False before parsing is tried.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' Any other text must be an absolute URI, or the Uri constructor throws. That
            ' exception would reach the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' A property bag that XmlSerializer fills from replies and writes into requests. Each public
    ''' read/write property maps to an element in the service namespace, and the implicit
    ''' parameterless constructor is what the serializer uses to create it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://BillQuickOnlineHost/")>  _
    Public Class BQConnection
        
        ''' <summary>
        ''' Backing fields are not serialized directly. Only the public properties below are read
        ''' and written.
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
        ''' When the reply has no element for this value, the field keeps its default of False.
        ''' </summary>
        Private hasMultipleDBField As Boolean
        
        Private epField As String
        
        ''' <summary>
        ''' Each property below only stores or returns its field, so any value, including Nothing,
        ''' passes through unchanged.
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
        
        Public Property HasMultipleDB() As Boolean
            Get
                Return Me.hasMultipleDBField
            End Get
            Set
                Me.hasMultipleDBField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Serialized under the element name EP, like the others, which follow their property
        ''' names.
        ''' </summary>
        Public Property EP() As String
            Get
                Return Me.epField
            End Get
            Set
                Me.epField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Event args for the async form of DBConnect. They keep the raw reply array and expose its
    ''' first item typed as BQConnection.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class DBConnectCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The reply array from InvokeAsync. It can be Nothing when the call failed or was
        ''' cancelled, which is why reads go through RaiseExceptionIfNecessary first.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly, such as the completion callbacks, can build these
        ''' args.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Reading this after an error rethrows it wrapped in TargetInvocationException, and after
        ''' a cancel throws InvalidOperationException. The array is indexed only when the call
        ''' succeeded.
        ''' </summary>
        Public ReadOnly Property Result() As BQConnection
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),BQConnection)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' The same shape as the DBConnect args, filled by the DBConnect1 callback.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class DBConnect1CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As BQConnection
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),BQConnection)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' The same shape, filled by the GetConnection callback.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetConnectionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As BQConnection
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),BQConnection)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' The SaveSyncSettings args. Result unboxes the first reply item to Boolean.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SaveSyncSettingsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Throws for a failed or cancelled call, just as the other Result properties do, rather
        ''' than returning False.
        ''' </summary>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' The CreateNewAccount args. They carry both the returned string and the updated account id
    ''' that the blocking form writes back through ByRef.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CreateNewAccountCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
        
        ''' <summary>
        ''' Index 1 holds the value the service sent back for the ByRef parameter. The same error
        ''' check guards it.
        ''' </summary>
        Public ReadOnly Property strActID() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' The sendTransactionDetails args. Result is the string the service returned.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class sendTransactionDetailsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler types for the six completed events. Each takes the proxy as sender and the typed
    ''' args for its own operation.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub CreateNewAccountCompletedEventHandler(ByVal sender As Object, ByVal e As CreateNewAccountCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub DBConnect1CompletedEventHandler(ByVal sender As Object, ByVal e As DBConnect1CompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub DBConnectCompletedEventHandler(ByVal sender As Object, ByVal e As DBConnectCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub GetConnectionCompletedEventHandler(ByVal sender As Object, ByVal e As GetConnectionCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub SaveSyncSettingsCompletedEventHandler(ByVal sender As Object, ByVal e As SaveSyncSettingsCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub sendTransactionDetailsCompletedEventHandler(ByVal sender As Object, ByVal e As sendTransactionDetailsCompletedEventArgs)
    
End Namespace
