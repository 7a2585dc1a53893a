' Enums shared by the time/expense, project-control and payment classes (members as the code uses them).
Namespace BQENUMS
    Public Enum BQWS_DataBaseType
        MSAccess = 0
        SQL = 1
    End Enum

    Public Enum BQWS_CallingPage
        TimeCardPage
        ProjectControl
        ExpenseLogPage
    End Enum

    Public Enum BQWS_Status
        Active
        InActive
        All
    End Enum

    Public Enum BQWS_TableName
        Projects
        Employees
        EmpVen
        Activities
        Vendors
        Expenses
        ControlActivity
        ControlExpenses
        ControlProject
        IncomeExpenseAccount
        Items
    End Enum

    ''' <summary>In the order of the payment screen's View By list.</summary>
    Public Enum BQWS_ViewBY
        Client = 0
        Project = 1
        Invoice = 2
        ReferenceNum = 3
    End Enum

    Public Enum BQWS_FillGridAS
        Project
        Employee
        Activity
        Expense
    End Enum

    Public Enum BQWS_ProjectControlType
        Employee
        Activity
        Expense
    End Enum

    Public Enum BQWS_EmployeeControlType
        Project
        Activity
        Expense
    End Enum

    ''' <summary>Stored as a number in the data (same numbers as 001's CompTimeFrequency).</summary>
    Public Enum BQWS_CompTimeFrequency
        Daily = 0
        Weekly = 1
        BiWeekly = 2
        SemiMonthly = 3
        Monthly = 4
        Yearly = 5
    End Enum

    ''' <summary>Payment.PayMethod codes: the numbers of mdlGProc.gf_PaymentMethod, then the later methods in list order.</summary>
    Public Enum BQWS_PayMethods
        CHECK = 1
        CASH = 2
        CREDIT = 3
        WRITEOFF = 4
        OTHER = 5
        DEBIT = 6
        CREDITCARD = 7
        EFT = 8
        MONEY_ORDER = 9
        USE_RETAINER = 10
        NSF = 11
        PAYPAL = 12
        ECheck = 13
        WireTransfer = 14
    End Enum

    ''' <summary>TimeEntry.ApprovalStatus.</summary>
    Public Enum BQWS_ApprovalStatus
        NotSubmitted = 0
        Submitted = 1
    End Enum

    Public Enum DORVEDOR_TableName
        Projects
        Employees
        EmpVen
        Vendors
        Activities
        Expenses
        IncomeExpenseAccount
    End Enum

    Public Enum DORVEDOR_Status
        Active
        InActive
        All
    End Enum

    Public Enum DORVEDOR_CallingPage
        TimeCardPage
        ExpenseLogPage
    End Enum

    Public Enum DORVEDOR_DataBaseType
        MSAccess = 0
        SQL = 1
    End Enum
End Namespace
