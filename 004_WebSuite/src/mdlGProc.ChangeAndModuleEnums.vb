' Module members that only the vendor/purchasing and activity/expense screens use.
Partial Module mdlGProc

    ''' <summary>Operation codes for ChangeIDHistory rows (gp_ChangeIDHistoryAddRecord): a removed
    ''' purchase order is written as the deletes elsewhere are (operation 1).</summary>
    Public Enum ChangeTables
        History_PurchaseOrder = 1
    End Enum

End Module

''' <summary>Security module numbers (SecurityTable.ModuleID) by name: the service fee schedule
''' rights sit next to the expense fee schedule's (module 12, read by ExpenseFeeSchedule).</summary>
Partial Public Class SecurityModule
    Public Enum SecurityModuleType
        sft_imv_SFS = 11
    End Enum
End Class
