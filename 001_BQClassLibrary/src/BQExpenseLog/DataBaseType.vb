' Enumeration of database back ends available to expense-log code.
Namespace BQExpenseLog
    Public Enum DataBaseType
        MSAccess = 0
        SQL = 1
        MSDE = 2
        Oracle = 3
    End Enum
End Namespace
