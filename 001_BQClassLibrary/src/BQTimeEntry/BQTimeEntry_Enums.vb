' Enumerations for time-entry code: supported database back ends and how often compensatory time
' recurs.
Namespace BQTimeEntry
    Public Enum DataBaseType
        MSAccess = 0
        SQL = 1
        MSDE = 2
        Oracle = 3
    End Enum
    Public Enum CompTimeFrequency
        Daily = 0
        Weekly = 1
        BiWeekly = 2
        SemiMonthly = 3
        Monthly = 4
        Yearly = 5
    End Enum
End Namespace
