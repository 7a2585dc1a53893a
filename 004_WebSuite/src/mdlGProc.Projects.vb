Partial Public Module mdlGProc
    ' Tabs of the project editor, as its tab buttons number them in txtpnl (1 General ... 5 Templates);
    ' the totals are on the accounting tab.
    Public Enum EnumDetailsTab
        ProjectTotals = 3
    End Enum
End Module
