' Holds the values of one payment record in protected fields, exposed through plain get/set
' properties so that other code can fill the object and read it back. Apart from PayMethod's type
' conversion, only PreviousPayId changes the value it is given. Its setter quotes the identifier
' for a SQL string, and it picks the form from DatabaseType at the moment of assignment, so
' DatabaseType has to be set first. Subclasses can read the fields directly, and they see the
' stored, already quoted form.
Namespace BQWS_Payments
    Public Class DL_Payment_Variables
        Protected m_PayID As Guid
        ''' <summary>
        ''' Holds the quoted text written by PreviousPayId's setter, but the initial empty string
        ''' carries no quotes, so code reading this field cannot assume the quoted form before the
        ''' setter has run.
        ''' </summary>
        Protected m_PrevPayID As String = String.Empty
        ''' <summary>
        ''' Now.Date is evaluated when the object is created, so the default is that day at
        ''' midnight, not the day a payment is saved; m_payInvDate below behaves the same way.
        ''' </summary>
        Protected m_PayDate As Date = Now.Date
        Protected m_PayAmtApplied As Double = 0
        Protected m_TotalPaid As Double = 0
        Protected m_PayRemainder As Double = 0
        Protected m_PayRef As String = String.Empty
        Protected m_PayMemo As String = String.Empty
        Protected m_PayRetainer As Double = 0
        ''' <summary>
        ''' Stored as Int16 even though PayMethod exposes BQWS_PayMethods, so both accessors convert
        ''' implicitly between the enum and this integer type.
        ''' </summary>
        Protected m_payMethod As Int16
        Protected m_ClientID As String = String.Empty
        Protected m_ProjectID As String = String.Empty
        Protected m_InvoiceNo As String = String.Empty
        Protected m_ReferenceNum As String = String.Empty
        Protected m_PayLateFee As Double = 0
        Protected m_payInvDate As Date = Now.Date
        Protected m_PayEnteredBy As String = String.Empty
        Protected m_PayModifiedBy As String = String.Empty
        ''' <summary>
        ''' Kept as text rather than a Date, so its format is whatever the caller supplies.
        ''' </summary>
        Protected m_PayLastModifiedOn As String = String.Empty
        Protected m_PayOldID As Integer = 0
        ''' <summary>
        ''' Has no initializer, unlike m_PayDate, so until LastUpdated is set it holds the default
        ''' Date value rather than the current day.
        ''' </summary>
        Protected m_LastUpdated As Date
        Protected m_PayNotes As String = String.Empty
        Protected m_TransactionID As String = String.Empty
        ''' <summary>
        ''' Defaults to MSAccess, which decides the quoting PreviousPayId applies unless
        ''' DatabaseType is changed before that property is assigned.
        ''' </summary>
        Protected m_DatabaseType As WebSuite.BQENUMS.BQWS_DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess
        Protected m_CurrentPRA As Double = 0
        Protected m_CurrentCRA As Double = 0
        Protected m_RetainagePayAmt As Double = 0
        Protected m_IsLateFeeInvoice As Integer = 0

        Public Property CurrentPRA() As Double
            Get
                Return m_CurrentPRA
            End Get
            Set(ByVal Value As Double)
                m_CurrentPRA = Value
            End Set
        End Property

        Public Property CurrentCRA() As Double
            Get
                Return m_CurrentCRA
            End Get
            Set(ByVal Value As Double)
                m_CurrentCRA = Value
            End Set
        End Property

        ''' <summary>
        ''' Changing this after PreviousPayId has been set does not requote the stored identifier;
        ''' only later assignments use the new type.
        ''' </summary>
        Public Property DatabaseType() As WebSuite.BQENUMS.BQWS_DataBaseType
            Get
                Return m_DatabaseType
            End Get
            Set(ByVal value As WebSuite.BQENUMS.BQWS_DataBaseType)
                m_DatabaseType = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the stored value already quoted, so an identifier set as ABC under MSAccess is
        ''' read back as 'ABC'.
        ''' </summary>
        Public Property PreviousPayId() As String
            Get
                Return m_PrevPayID
            End Get
            Set(ByVal Value As String)
                ' The type is read at the time of assignment: with MSAccess, ABC is stored as
                ' 'ABC'; with any other type it becomes '{ABC}', with braces inside the single
                ' quotes. Assigning the getter's result back wraps it a second time, giving
                ' ''ABC'' under MSAccess.
                If m_DatabaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                    Value = "'" & Value & "'"
                Else
                    Value = "'{" & Value & "}'"
                End If
                m_PrevPayID = Value
            End Set
        End Property

        Public Property TotalPaid() As Double
            Get
                Return m_TotalPaid
            End Get
            Set(ByVal Value As Double)
                m_TotalPaid = Value
            End Set
        End Property

        ''' <summary>
        ''' The getter widens the stored Int16 back to the enum and the setter narrows the enum into
        ''' Int16, both through implicit conversion.
        ''' </summary>
        Public Property PayMethod() As WebSuite.BQENUMS.BQWS_PayMethods
            Get
                Return m_payMethod
            End Get
            Set(ByVal Value As WebSuite.BQENUMS.BQWS_PayMethods)
                m_payMethod = Value
            End Set
        End Property

        Public Property PayID() As Guid
            Get
                Return m_PayID
            End Get
            Set(ByVal Value As Guid)
                m_PayID = Value
            End Set
        End Property

        Public Property PayDate() As Date
            Get
                Return m_PayDate
            End Get
            Set(ByVal Value As Date)
                m_PayDate = Value
            End Set
        End Property

        Public Property PayInvDate() As Date
            Get
                Return m_payInvDate
            End Get
            Set(ByVal Value As Date)
                m_payInvDate = Value
            End Set
        End Property

        Public Property PayAmtApplied() As Double
            Get
                Return m_PayAmtApplied
            End Get
            Set(ByVal Value As Double)
                m_PayAmtApplied = Value
            End Set
        End Property

        Public Property PayRemainder() As Double
            Get
                Return m_PayRemainder
            End Get
            Set(ByVal Value As Double)
                m_PayRemainder = Value
            End Set
        End Property

        Public Property PayRef() As String
            Get
                Return m_PayRef
            End Get
            Set(ByVal Value As String)
                m_PayRef = Value
            End Set
        End Property

        Public Property PayMemo() As String
            Get
                Return m_PayMemo
            End Get
            Set(ByVal Value As String)
                m_PayMemo = Value
            End Set
        End Property

        Public Property PayRetainer() As Double
            Get
                Return m_PayRetainer
            End Get
            Set(ByVal Value As Double)
                m_PayRetainer = Value
            End Set
        End Property

        Public Property ClientID() As String
            Get
                Return m_ClientID
            End Get
            Set(ByVal Value As String)
                m_ClientID = Value
            End Set
        End Property

        Public Property PayLateFee() As Double
            Get
                Return m_PayLateFee
            End Get
            Set(ByVal Value As Double)
                m_PayLateFee = Value
            End Set
        End Property

        Public Property ProjectID() As String
            Get
                Return m_ProjectID
            End Get
            Set(ByVal Value As String)
                m_ProjectID = Value
            End Set
        End Property

        Public Property InvoiceNo() As String
            Get
                Return m_InvoiceNo
            End Get
            Set(ByVal Value As String)
                m_InvoiceNo = Value
            End Set
        End Property

        Public Property ReferenceNum() As String
            Get
                Return m_ReferenceNum
            End Get
            Set(ByVal Value As String)
                m_ReferenceNum = Value
            End Set
        End Property

        Public Property PayEnteredBy() As String
            Get
                Return m_PayEnteredBy
            End Get
            Set(ByVal Value As String)
                m_PayEnteredBy = Value
            End Set
        End Property

        Public Property PayModifiedBy() As String
            Get
                Return m_PayModifiedBy
            End Get
            Set(ByVal Value As String)
                m_PayModifiedBy = Value
            End Set
        End Property

        Public Property PayLastModifiedOn() As String
            Get
                Return m_PayLastModifiedOn
            End Get
            Set(ByVal Value As String)
                m_PayLastModifiedOn = Value
            End Set
        End Property

        Public Property PayOldID() As Integer
            Get
                Return m_PayOldID
            End Get
            Set(ByVal Value As Integer)
                m_PayOldID = Value
            End Set
        End Property

        Public Property LastUpdated() As Date
            Get
                Return m_LastUpdated
            End Get
            Set(ByVal Value As Date)
                m_LastUpdated = Value
            End Set
        End Property

        Public Property PayNotes() As String
            Get
                Return m_PayNotes
            End Get
            Set(ByVal Value As String)
                m_PayNotes = Value
            End Set
        End Property

        Public Property RetainagePayAmt() As Double
            Get
                Return m_RetainagePayAmt
            End Get
            Set(ByVal Value As Double)
                m_RetainagePayAmt = Value
            End Set
        End Property

        ''' <summary>
        ''' An Integer rather than a Boolean; nothing here limits it to particular values.
        ''' </summary>
        Public Property IsLateFeeInvoice() As Integer
            Get
                Return m_IsLateFeeInvoice
            End Get
            Set(ByVal Value As Integer)
                m_IsLateFeeInvoice = Value
            End Set
        End Property

    End Class
End Namespace
