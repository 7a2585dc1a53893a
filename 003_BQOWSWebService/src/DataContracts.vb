' Contracts exchanged with the mobile callers. The empty namespace keeps element names bare. Read
' contracts are filled by BQOService.fp_ToList, which matches each property name to a result
' column, so renaming a property silently stops it from being filled. Properties with no matching
' column keep their initial value. Properties typed String receive dates as US-format text and
' other values as text. Non-string properties get the column value converted with invariant
' culture.
Imports System.Runtime.Serialization

' Data exchanged with the mobile callers of IBQOService. Member names follow the columns of the
' data file (and the 001 classes) that they carry; dates travel as M/d/yyyy text.

''' <summary>Answer to ValidateUser: the token the other calls pass, and the user's security.</summary>
<DataContract([Namespace]:="")> Public Class ValidateUser
    ''' <summary>
    ''' Set True only after both the password and web user checks pass.
    ''' </summary>
    <DataMember()> Public Property IsValid As Boolean
    <DataMember()> Public Property Message As String = ""
    ''' <summary>
    ''' The value every later call passes; empty when the login failed.
    ''' </summary>
    <DataMember()> Public Property TokenID As String = ""
    <DataMember()> Public Property UserID As String = ""
    <DataMember()> Public Property EmployeeID As String = ""
    <DataMember()> Public Property IsSecurityOn As Boolean
    <DataMember()> Public Property TESecurity As String = ""
    <DataMember()> Public Property ELSecurity As String = ""
End Class

''' <summary>Outcome of one save or request: the record concerned, success, and the message (or value).</summary>
<DataContract([Namespace]:="")> Public Class ReturnStatus
    ''' <summary>
    ''' The entry's ID for saves, or the inserted ID for a new entry. GetGlobalSettings puts the
    ''' parameter ID here and the value in Message.
    ''' </summary>
    <DataMember()> Public Property RecordID As String = ""
    <DataMember()> Public Property Status As Boolean
    <DataMember()> Public Property Message As String = ""
End Class

''' <summary>
''' Filled from the activity list query, which selects exactly these four columns.
''' </summary>
<DataContract([Namespace]:="")> Public Class ActivityData
    <DataMember()> Public Property ActivityID As String
    <DataMember()> Public Property ActivityDescription As String
    <DataMember()> Public Property ActivityBillable As Integer
    <DataMember()> Public Property AC_MinHours As Decimal
End Class

''' <summary>
''' Filled from the rows GetExpense returns, matched by column name.
''' </summary>
<DataContract([Namespace]:="")> Public Class ExpenseData
    <DataMember()> Public Property ExpID As String
    <DataMember()> Public Property ExpDescription As String
    <DataMember()> Public Property ExpBillable As Integer
    <DataMember()> Public Property Reimbursable As Integer
End Class

''' <summary>
''' Filled from the rows GetProject returns; columns not listed here are dropped.
''' </summary>
<DataContract([Namespace]:="")> Public Class ProjectData
    <DataMember()> Public Property ProjectID As String
    <DataMember()> Public Property ProjectName As String
    <DataMember()> Public Property ClientID As String
    <DataMember()> Public Property ProjectStreet As String
    <DataMember()> Public Property ProjectZip As String
    <DataMember()> Public Property IsTEProj As Integer
    <DataMember()> Public Property IsELProj As Integer
End Class

''' <summary>
''' Filled from the rows GetEmployee returns, matched by column name.
''' </summary>
<DataContract([Namespace]:="")> Public Class EmployeeData
    <DataMember()> Public Property EmployeeID As String
    <DataMember()> Public Property EmpLName As String
    <DataMember()> Public Property EmpFName As String
    <DataMember()> Public Property EmpBillRate As Decimal
    <DataMember()> Public Property EmpCostRate As Decimal
End Class

<DataContract([Namespace]:="")> Public Class TimeEntryData
    <DataMember()> Public Property TEID As String
    <DataMember()> Public Property EmployeeID As String
    <DataMember()> Public Property ProjectID As String
    <DataMember()> Public Property ActivityID As String
    <DataMember()> Public Property TEHours As Decimal
    ''' <summary>
    ''' Time entry saves store TEHours here when the caller sends 0.
    ''' </summary>
    <DataMember()> Public Property aHours As Decimal
    <DataMember()> Public Property TEDescription As String
    ''' <summary>
    ''' Date columns arrive as US-format text through MakeUSDATE.
    ''' </summary>
    <DataMember()> Public Property TEDate As String
    <DataMember()> Public Property TEBill As Integer
    <DataMember()> Public Property TEOT As Integer
    <DataMember()> Public Property TEPosted As Integer
    <DataMember()> Public Property TEBillStatus As String
    <DataMember()> Public Property ApprovalStatus As String
    <DataMember()> Public Property TEMemo As String
    <DataMember()> Public Property HasLinkedFiles As Integer
    <DataMember()> Public Property ApprovedBy As String
End Class

<DataContract([Namespace]:="")> Public Class ExpenseLogData
    <DataMember()> Public Property ELID As String
    <DataMember()> Public Property EmployeeID As String
    <DataMember()> Public Property ProjectID As String
    <DataMember()> Public Property ExpID As String
    <DataMember()> Public Property ELUnits As Decimal
    <DataMember()> Public Property ELCost As Decimal
    <DataMember()> Public Property ELCostAmt As Decimal
    <DataMember()> Public Property ELMarkup As Decimal
    <DataMember()> Public Property ELDescription As String
    <DataMember()> Public Property ELBillable As Integer
    ''' <summary>
    ''' US-format text made by MakeUSDATE from the stored date.
    ''' </summary>
    <DataMember()> Public Property ELDate As String
    <DataMember()> Public Property ELChgAmt As Decimal
    <DataMember()> Public Property ELPosted As Integer
    <DataMember()> Public Property ELBilled As String
    <DataMember()> Public Property ApprovalStatus As String
    <DataMember()> Public Property ELMemo As String
    <DataMember()> Public Property HasLinkedFiles As Integer
    <DataMember()> Public Property ApprovedBy As String
    <DataMember()> Public Property Reimbursable As Integer
End Class

''' <summary>A time entry to add (empty TEID), change or delete (ToBeDeleted).</summary>
<DataContract([Namespace]:="")> Public Class SaveTimeEntry
    ''' <summary>
    ''' An empty or absent TEID means insert, because VB string comparison treats Nothing as "".
    ''' </summary>
    <DataMember()> Public Property TEID As String = ""
    <DataMember()> Public Property ProjectID As String
    <DataMember()> Public Property ActivityID As String
    ''' <summary>
    ''' Parsed with invariant culture, month before day; text that cannot be parsed fails the item.
    ''' </summary>
    <DataMember()> Public Property TEDate As String
    <DataMember()> Public Property TEHours As Decimal
    ''' <summary>
    ''' 0 means "same as TEHours" when the entry is saved.
    ''' </summary>
    <DataMember()> Public Property aHours As Decimal
    <DataMember()> Public Property TEDescription As String = ""
    <DataMember()> Public Property TEMemo As String = ""
    ''' <summary>
    ''' When True, only TEID is used. An unknown or empty TEID reports "Entry not found.".
    ''' </summary>
    <DataMember()> Public Property ToBeDeleted As Boolean
End Class

''' <summary>An expense entry to add (empty ELID), change or delete (ToBeDeleted).</summary>
<DataContract([Namespace]:="")> Public Class SaveExpenseEntry
    ''' <summary>
    ''' An empty or absent ELID means insert.
    ''' </summary>
    <DataMember()> Public Property ELID As String = ""
    <DataMember()> Public Property ProjectID As String
    <DataMember()> Public Property ExpID As String
    ''' <summary>
    ''' Parsed with invariant culture, month before day.
    ''' </summary>
    <DataMember()> Public Property ELDate As String
    <DataMember()> Public Property ELUnits As Decimal = 1
    <DataMember()> Public Property ELCost As Decimal
    <DataMember()> Public Property ELDescription As String = ""
    <DataMember()> Public Property ELMemo As String = ""
    ''' <summary>
    ''' When True, only ELID is used. The existing entry's project is loaded before it is deleted.
    ''' </summary>
    <DataMember()> Public Property ToBeDeleted As Boolean
End Class

''' <summary>A new hosted account, handed to the account host.</summary>
<DataContract([Namespace]:="")> Public Class AccountData
    ''' <summary>
    ''' Passed field by field to the account host's CreateNewAccount.
    ''' </summary>
    <DataMember()> Public Property CRMID As String = ""
    <DataMember()> Public Property Email As String = ""
    <DataMember()> Public Property FirstName As String = ""
    <DataMember()> Public Property LastName As String = ""
    <DataMember()> Public Property CompanyName As String = ""
    <DataMember()> Public Property Phone As String = ""
    <DataMember()> Public Property CountryName As String = ""
    <DataMember()> Public Property IndustryName As String = ""
    <DataMember()> Public Property AdminUserName As String = ""
    <DataMember()> Public Property AdminPassword As String = ""
End Class

''' <summary>
''' Filled by column name except FileName, which is taken from the last part of FileURL.
''' </summary>
<DataContract([Namespace]:="")> Public Class LinkedFile
    <DataMember()> Public Property LinkedFileID As String
    <DataMember()> Public Property LinkedRecordID As String
    <DataMember()> Public Property EntryType As Integer
    <DataMember()> Public Property FileName As String
    <DataMember()> Public Property Description As String
    ''' <summary>
    ''' US-format text from the stored LastUpdated.
    ''' </summary>
    <DataMember()> Public Property LastUpdated As String
    <DataMember()> Public Property EmployeeID As String
End Class

''' <summary>A submittal (work flow action) on a time (EntryType 8) or expense (7) entry.</summary>
<DataContract([Namespace]:="")> Public Class WorkFlowData
    ''' <summary>
    ''' The entry the action applies to.
    ''' </summary>
    <DataMember()> Public Property LinkedRecordID As String
    <DataMember()> Public Property EntryType As Integer
    ''' <summary>
    ''' Sent to the work flow as its text form.
    ''' </summary>
    <DataMember()> Public Property WorkFlowAction As Integer
    <DataMember()> Public Property SentTo As String = ""
    <DataMember()> Public Property Notes As String = ""
    <DataMember()> Public Property WorkFlowType As String = ""
End Class
