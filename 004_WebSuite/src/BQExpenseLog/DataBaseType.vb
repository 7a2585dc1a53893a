' Numbers the two database kinds the code can name: 0 and 1.
Namespace BQExpenseLog
    Public Enum DataBaseType
        MSAccess = 0
        SQL = 1
    End Enum
End Namespace
