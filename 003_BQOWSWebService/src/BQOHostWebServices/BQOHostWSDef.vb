' Holds the client-side types for calling a remote host web service over SOAP: a key/name pair
' that the XML serializer fills from the host's namespace, one completion-args class per
' asynchronous operation, and the matching handler delegates. When an asynchronous call finishes,
' code inside this assembly builds the operation's args from the call's raw result array, any
' error, a cancelled flag and the caller's user state, then passes them to handlers of the
' matching delegate type. A handler reads Result, which first rethrows a stored failure and only
' then casts the chosen slot of the result array. Results are read-only once built, so handlers
' share the array without changing it.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace BQOHostWebServices
	
	''' <summary>
	''' Key/Name pair that the XmlType attribute binds to the host's XML namespace, so that elements
	''' in a plan-list response deserialize into it; DebuggerStepThrough keeps the debugger from
	''' stepping into its plain accessors.
	''' </summary>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.17929"),  _
	 System.SerializableAttribute(),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code"),  _
	 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://BillQuickOnlineHost/")>  _
	Public Class BQOHostListObject
		
		''' <summary>
		''' Backing field for Key; it stays Nothing until the deserializer or a caller sets it.
		''' </summary>
		Private keyField As String
		
		''' <summary>
		''' Backing field for Name, following the same rule as keyField.
		''' </summary>
		Private nameField As String
		
		'''<remarks/>
		Public Property Key() As String
			Get
				Return Me.keyField
			End Get
			Set
				Me.keyField = value
			End Set
		End Property
		
		'''<remarks/>
		Public Property Name() As String
			Get
				Return Me.nameField
			End Get
			Set
				Me.nameField = value
			End Set
		End Property
	End Class
	
	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code")>  _
	Public Class DBConnectCompletedEventArgs
		Inherits System.ComponentModel.AsyncCompletedEventArgs
		
		''' <summary>
		''' Return values of the finished call, in the order the call produced them; slot 0 is the
		''' operation's return value.
		''' </summary>
		Private results() As Object
		
		''' <summary>
		''' Friend, so only code in this assembly can build the args; the error, cancelled flag and
		''' user state go to the base class, which later uses them to decide whether reading Result
		''' must throw.
		''' </summary>
		Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
			MyBase.New(exception, cancelled, userState)
			Me.results = results
		End Sub
		
		'''<remarks/>
		Public ReadOnly Property Result() As BQConnection
			Get
				' The base check throws when the call failed (wrapping the stored error) or was
				' cancelled, so a handler never casts a result array from a failed call.
				Me.RaiseExceptionIfNecessary
				' A Nothing in slot 0 casts to Nothing, so a successful call can still give a
				' Nothing connection.
				Return CType(Me.results(0),BQConnection)
			End Get
		End Property
	End Class
	
	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code")>  _
	Public Class DBConnect1CompletedEventArgs
		Inherits System.ComponentModel.AsyncCompletedEventArgs
		
		''' <summary>
		''' Same layout as the DBConnect args: slot 0 holds the return value.
		''' </summary>
		Private results() As Object
		
		Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
			MyBase.New(exception, cancelled, userState)
			Me.results = results
		End Sub
		
		'''<remarks/>
		Public ReadOnly Property Result() As BQConnection
			Get
				' Rethrows a stored error or cancellation before the cast, as in every Result
				' below.
				Me.RaiseExceptionIfNecessary
				Return CType(Me.results(0),BQConnection)
			End Get
		End Property
	End Class
	
	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code")>  _
	Public Class GetConnectionCompletedEventArgs
		Inherits System.ComponentModel.AsyncCompletedEventArgs
		
		''' <summary>
		''' Slot 0 holds the connection returned by GetConnection.
		''' </summary>
		Private results() As Object
		
		Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
			MyBase.New(exception, cancelled, userState)
			Me.results = results
		End Sub
		
		'''<remarks/>
		Public ReadOnly Property Result() As BQConnection
			Get
				Me.RaiseExceptionIfNecessary
				Return CType(Me.results(0),BQConnection)
			End Get
		End Property
	End Class
	
	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code")>  _
	Public Class SaveSyncSettingsCompletedEventArgs
		Inherits System.ComponentModel.AsyncCompletedEventArgs
		
		''' <summary>
		''' Slot 0 holds the boolean outcome of saving sync settings.
		''' </summary>
		Private results() As Object
		
		Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
			MyBase.New(exception, cancelled, userState)
			Me.results = results
		End Sub
		
		'''<remarks/>
		Public ReadOnly Property Result() As Boolean
			Get
				Me.RaiseExceptionIfNecessary
				' Converting a Nothing object to Boolean yields False, so an empty slot reads as a
				' failed save rather than throwing.
				Return CType(Me.results(0),Boolean)
			End Get
		End Property
	End Class
	
	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code")>  _
	Public Class CreateNewAccountCompletedEventArgs
		Inherits System.ComponentModel.AsyncCompletedEventArgs
		
		''' <summary>
		''' This operation returns two values: slot 0 is the return string and slot 1 is the
		''' strActID output.
		''' </summary>
		Private results() As Object
		
		Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
			MyBase.New(exception, cancelled, userState)
			Me.results = results
		End Sub
		
		'''<remarks/>
		Public ReadOnly Property Result() As String
			Get
				' Slot 0 is the method's own return value.
				Me.RaiseExceptionIfNecessary
				Return CType(Me.results(0),String)
			End Get
		End Property
		
		'''<remarks/>
		Public ReadOnly Property strActID() As String
			Get
				' Slot 1 is the second value the call produced; it is checked for failure exactly
				' like Result, so both properties throw together.
				Me.RaiseExceptionIfNecessary
				Return CType(Me.results(1),String)
			End Get
		End Property
	End Class
	
	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code")>  _
	Public Class getPlanListCompletedEventArgs
		Inherits System.ComponentModel.AsyncCompletedEventArgs
		
		''' <summary>
		''' Slot 0 holds the array of key/name pairs returned for the plan list.
		''' </summary>
		Private results() As Object
		
		Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
			MyBase.New(exception, cancelled, userState)
			Me.results = results
		End Sub
		
		'''<remarks/>
		Public ReadOnly Property Result() As BQOHostListObject()
			Get
				Me.RaiseExceptionIfNecessary
				' The array is cast, not copied, so changes made by one handler are seen by every
				' later handler of the same event.
				Return CType(Me.results(0),BQOHostListObject())
			End Get
		End Property
	End Class
	
	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code")>  _
	Public Class sendTransactionDetailsCompletedEventArgs
		Inherits System.ComponentModel.AsyncCompletedEventArgs
		
		''' <summary>
		''' Slot 0 holds the string reply to sendTransactionDetails.
		''' </summary>
		Private results() As Object
		
		Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
			MyBase.New(exception, cancelled, userState)
			Me.results = results
		End Sub
		
		'''<remarks/>
		Public ReadOnly Property Result() As String
			Get
				Me.RaiseExceptionIfNecessary
				Return CType(Me.results(0),String)
			End Get
		End Property
	End Class
	
	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code")>  _
	Public Class GetVersionCompletedEventArgs
		Inherits System.ComponentModel.AsyncCompletedEventArgs
		
		''' <summary>
		''' Slot 0 holds the version string returned by the host.
		''' </summary>
		Private results() As Object
		
		Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
			MyBase.New(exception, cancelled, userState)
			Me.results = results
		End Sub
		
		'''<remarks/>
		Public ReadOnly Property Result() As String
			Get
				Me.RaiseExceptionIfNecessary
				Return CType(Me.results(0),String)
			End Get
		End Property
	End Class
	
	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code")>  _
	Public Class GetAccountDetailIDCompletedEventArgs
		Inherits System.ComponentModel.AsyncCompletedEventArgs
		
		''' <summary>
		''' Slot 0 holds the account detail ID string.
		''' </summary>
		Private results() As Object
		
		Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
			MyBase.New(exception, cancelled, userState)
			Me.results = results
		End Sub
		
		'''<remarks/>
		Public ReadOnly Property Result() As String
			Get
				' A failed or cancelled call throws here instead of returning Nothing.
				Me.RaiseExceptionIfNecessary
				Return CType(Me.results(0),String)
			End Get
		End Property
	End Class
	
	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
	Public Delegate Sub CreateNewAccountCompletedEventHandler(ByVal sender As Object, ByVal e As CreateNewAccountCompletedEventArgs)
	
	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
	Public Delegate Sub DBConnect1CompletedEventHandler(ByVal sender As Object, ByVal e As DBConnect1CompletedEventArgs)
	
	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
	Public Delegate Sub DBConnectCompletedEventHandler(ByVal sender As Object, ByVal e As DBConnectCompletedEventArgs)
	
	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
	Public Delegate Sub GetAccountDetailIDCompletedEventHandler(ByVal sender As Object, ByVal e As GetAccountDetailIDCompletedEventArgs)
	
	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
	Public Delegate Sub GetConnectionCompletedEventHandler(ByVal sender As Object, ByVal e As GetConnectionCompletedEventArgs)
	
	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
	Public Delegate Sub GetVersionCompletedEventHandler(ByVal sender As Object, ByVal e As GetVersionCompletedEventArgs)
	
	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
	Public Delegate Sub SaveSyncSettingsCompletedEventHandler(ByVal sender As Object, ByVal e As SaveSyncSettingsCompletedEventArgs)
	
	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
	Public Delegate Sub getPlanListCompletedEventHandler(ByVal sender As Object, ByVal e As getPlanListCompletedEventArgs)
	
	'''<remarks/>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929")>  _
	Public Delegate Sub sendTransactionDetailsCompletedEventHandler(ByVal sender As Object, ByVal e As sendTransactionDetailsCompletedEventArgs)
	
End Namespace
