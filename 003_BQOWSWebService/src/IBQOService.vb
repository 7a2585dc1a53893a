' Declares the REST contract that WCF exposes for the service: each operation maps a URI template
' to a method, with query-string placeholders bound by name to parameters and, in most operations,
' results serialized as JSON. Most operations take a token ID and an employee ID from the query
' string. The POST operations read a JSON body into a list or record. UploadFile reads the raw
' request body as a stream, and DownloadFile and GetVersion write a stream back unchanged.
Option Strict On
Option Explicit On
Imports System.ServiceModel
Imports System.ServiceModel.Web
Imports System
Imports System.IO
Imports BQOWSWebService.BQOHostWebServices
Imports System.Collections.Generic
Imports BQClassLibrary

''' <summary>
''' Marks the interface as the contract that the WCF host exposes; the implementing class supplies
''' the behaviour.
''' </summary>
<ServiceContract([Namespace]:="")> _
Public Interface IBQOService
	''' <summary>
	''' WCF binds every parameter from the query string, so the VB Optional defaults only apply to
	''' direct in-process callers, not to HTTP requests that leave a placeholder out.
	''' </summary>
	<OperationContract(), WebGet(UriTemplate:="ValidateUser?uid={pUserID}&pwd={pPassword}&baseurl={pBaseUrl}&datafileID={pDataFileID}", ResponseFormat:=WebMessageFormat.Json)> _
	Function ValidateUser(ByVal pUserID As String, ByVal pPassword As String, Optional ByVal pBaseUrl As String = "", Optional ByVal pDataFileID As String = "") As ValidateUser
	''' <summary>
	''' ServiceKnownType lets the serializer write ActivityData items in the list; placeholders bind
	''' by name, so the query order differs from the parameter order without harm.
	''' </summary>
	<OperationContract(), WebGet(UriTemplate:="GetActivityList?tokenid={pTokenID}&empid={pEmployeeID}&lastupdated={pLastUpdated}&pwhereclause={pWhereClause}&ProjectID={pProjectID}", ResponseFormat:=WebMessageFormat.Json), ServiceKnownType(GetType(ActivityData))> _
	Function GetActivityList(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pLastUpdated As String, Optional ByVal pProjectID As String = "", Optional ByVal pWhereClause As String = "") As List(Of ActivityData)
	''' <summary>
	''' Same query shape as GetActivityList, but with no known-type attribute.
	''' </summary>
	<OperationContract(), WebGet(UriTemplate:="GetExpenseList?tokenid={pTokenID}&empid={pEmployeeID}&lastupdated={pLastUpdated}&pwhereclause={pWhereClause}&ProjectID={pProjectID}", ResponseFormat:=WebMessageFormat.Json)> _
	Function GetExpenseList(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pLastUpdated As String, Optional ByVal pProjectID As String = "", Optional ByVal pWhereClause As String = "") As List(Of ExpenseData)
	''' <summary>
	''' Unlike the activity and expense lists, this operation has no project filter in its template.
	''' </summary>
	<OperationContract(), WebGet(UriTemplate:="GetProjectList?tokenid={pTokenID}&empid={pEmployeeID}&lastupdated={pLastUpdated}&pwhereclause={pWhereClause}", ResponseFormat:=WebMessageFormat.Json)> _
	Function GetProjectList(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pLastUpdated As String, Optional ByVal pWhereClause As String = "") As List(Of ProjectData)
	<OperationContract(), WebGet(UriTemplate:="GetEmployeeList?tokenid={pTokenID}&empid={pEmployeeID}&lastupdated={pLastUpdated}&pwhereclause={pWhereClause}", ResponseFormat:=WebMessageFormat.Json)> _
	Function GetEmployeeList(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pLastUpdated As String, Optional ByVal pWhereClause As String = "") As List(Of EmployeeData)
	<OperationContract(), WebGet(UriTemplate:="GetTimeEntry?tokenid={pTokenID}&empid={pEmployeeID}&lastupdated={pLastUpdated}&pwhereclause={pWhereClause}", ResponseFormat:=WebMessageFormat.Json)> _
	Function GetTimeEntry(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pLastUpdated As String, Optional ByVal pWhereClause As String = "") As List(Of TimeEntryData)
	<OperationContract(), WebGet(UriTemplate:="GetExpenseLog?tokenid={pTokenID}&empid={pEmployeeID}&lastupdated={pLastUpdated}&pwhereclause={pWhereClause}", ResponseFormat:=WebMessageFormat.Json)> _
	Function GetExpenseLog(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pLastUpdated As String, Optional ByVal pWhereClause As String = "") As List(Of ExpenseLogData)
	''' <summary>
	''' POST with a JSON request format: the token and employee ID come from the query string, and
	''' the JSON body is deserialized into the time-entry list.
	''' </summary>
	<OperationContract(), WebInvoke(Method:="POST", UriTemplate:="SaveTimeEntryData?tokenid={pTokenID}&empid={pEmployeeID}", ResponseFormat:=WebMessageFormat.Json, RequestFormat:=WebMessageFormat.Json)> _
	Function SaveTimeEntryData(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pTimeEntryList As List(Of SaveTimeEntry)) As List(Of ReturnStatus)
	''' <summary>
	''' Same shape as SaveTimeEntryData, but for a list of expense entries.
	''' </summary>
	<OperationContract(), WebInvoke(Method:="POST", UriTemplate:="SaveExpenseEntryData?tokenid={pTokenID}&empid={pEmployeeID}", ResponseFormat:=WebMessageFormat.Json, RequestFormat:=WebMessageFormat.Json)> _
	Function SaveExpenseEntryData(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pExpenseEntryList As List(Of SaveExpenseEntry)) As List(Of ReturnStatus)
	''' <summary>
	''' The template has no placeholders, so the whole JSON body becomes the AccountData and no
	''' token is required.
	''' </summary>
	<OperationContract(), WebInvoke(Method:="POST", UriTemplate:="CreateNewAccount", ResponseFormat:=WebMessageFormat.Json, RequestFormat:=WebMessageFormat.Json)> _
	Function CreateNewAccount(ByVal pAccount As AccountData) As ReturnStatus
	''' <summary>
	''' The Stream parameter takes the raw request body, so every other parameter must be bound from
	''' the template; pEntryType is converted to Integer, and a non-numeric value fails the request
	''' before the method runs.
	''' </summary>
	<OperationContract(), WebInvoke(Method:="POST", UriTemplate:="UploadFile?tokenid={pTokenID}&empid={pEmployeeID}&fileName={pfileName}&linkedRecordID={plinkedRecordID}&entryType={pEntryType}&baseurl={pBaseUrl}", ResponseFormat:=WebMessageFormat.Json)> _
	Function UploadFile(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pfileName As String, ByVal plinkedRecordID As String, ByVal pEntryType As Integer, ByVal pBaseUrl As String, ByVal imageStream As Stream) As ReturnStatus
	''' <summary>
	''' Returns a Stream with no ResponseFormat, so the file bytes are written to the response
	''' without any JSON wrapping.
	''' </summary>
	<OperationContract(), WebGet(UriTemplate:="DownloadFile?tokenid={pTokenID}&empid={pEmployeeID}&linkedID={pLinkedFileID}&baseurl={pBaseUrl}")> _
	Function DownloadFile(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pLinkedFileID As String, ByVal pBaseUrl As String) As Stream
	''' <summary>
	''' Lists the files attached to the record named by linkedRecordID.
	''' </summary>
	<OperationContract(), WebGet(UriTemplate:="GetLinkedFiles?tokenid={pTokenID}&empid={pEmployeeID}&linkedRecordID={plinkedRecordID}", ResponseFormat:=WebMessageFormat.Json)> _
	Function GetLinkedFiles(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal plinkedRecordID As String) As List(Of LinkedFile)
	''' <summary>
	''' A GET request, with the operation code passed as an Integer parsed from the query string.
	''' </summary>
	<OperationContract(), WebGet(UriTemplate:="SaveLinkedFiles?tokenid={pTokenID}&empid={pEmployeeID}&linkedID={pLinkedFileID}&operation={pOperation}", ResponseFormat:=WebMessageFormat.Json)> _
	Function SaveLinkedFiles(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pLinkedFileID As String, ByVal pOperation As Integer) As List(Of ReturnStatus)
	''' <summary>
	''' POST like the other save operations, but the body is deserialized into a list of
	''' WorkFlowData.
	''' </summary>
	<OperationContract(), WebInvoke(Method:="POST", UriTemplate:="SaveSubmitalInfo?tokenid={pTokenID}&empid={pEmployeeID}", ResponseFormat:=WebMessageFormat.Json, RequestFormat:=WebMessageFormat.Json)> _
	Function SaveSubmitalInfo(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pWorkFlowList As List(Of WorkFlowData)) As List(Of ReturnStatus)
	''' <summary>
	''' Takes no parameters and returns a Stream, so the reply body is whatever the implementation
	''' writes.
	''' </summary>
	<OperationContract(), WebGet(UriTemplate:="GetVersion")> _
	Function GetVersion() As Stream
	''' <summary>
	''' The caller supplies defaultValue in the query string alongside the parameter ID.
	''' </summary>
	<OperationContract(), WebGet(UriTemplate:="GetGlobalSettings?tokenid={pTokenID}&paramID={pParamID}&defaultValue={pDefaultValue}", ResponseFormat:=WebMessageFormat.Json)> _
	Function GetGlobalSettings(ByVal pTokenID As String, ByVal pParamID As String, ByVal pDefaultValue As String) As List(Of ReturnStatus)

End Interface
