Namespace BQExpenseLog
    ''' <summary>Security module of the expense log (SecurityTable.ModuleID, as EL1 reads it).</summary>
    Public Enum iModuleCode As Short
        ExpenseFeesToClient = 10
    End Enum

    ''' <summary>Flag positions in that module's settings string: post own entries (5), post entries (6).</summary>
    Public Enum iModuleActivityCode As Short
        EE_InvoiceSelf_Link = 5
        EE_InvoiceLink = 6
    End Enum

    ''' <summary>Highest flag position of the module's settings string.</summary>
    Public Enum iSecurityLevel As Short
        Supervisor = 28
    End Enum
End Namespace
