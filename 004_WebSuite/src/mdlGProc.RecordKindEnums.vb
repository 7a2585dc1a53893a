' Record kinds shared by the screens: to-do list owners and file-attachment entry types.
Partial Public Module mdlGProc

    ''' <summary>ToDoTable.EntryType of a task's owner record; All selects every kind.</summary>
    Public Enum enTables
        All = -1
        Employee = 0
        Vendor = 1
        Client = 2
        Project = 3
    End Enum

    ''' <summary>LinkedFiles.EntryType of an attachment's record (the numbers the queries and gf_GetLinkFilesCount use).</summary>
    Public Enum FileAttachmentEntryType
        ExpenseLog = 1
        TimeEntry = 2
        Project = 3
        Client = 4
        Vendor = 5
        Employee = 6
        VendorBill = 7
        Purchase_Order = 8
        Invoice = 9
        ServiceFeeSchedule = 11
        ExpenseFeeSchedule = 12
        Budget = 13
        Estimate = 14
        Messaging = 16
        ProjectJournal = 17
        PTO = 18
    End Enum

    ''' <summary>WorkFlow.WorkFlowAction: the numbers the workflow rows carry (1 submitted, 2 approved, 3 forwarded, 4 rejected, 5 approval taken back).</summary>
    Public Enum enWorkFlowAction
        Pending = 1
        Approved = 2
        ForwardForApproval = 3
        Rejected = 4
        Cancelled = 5
    End Enum
End Module
