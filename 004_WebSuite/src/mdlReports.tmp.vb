' TEMPORARY: drop this file when mdlReports (the Crystal report printing, written against the
' CrystalDecisions stand-in in stubs/) merges. Same shape as the callers use; it prints nothing and
' says so, and the callers show the message.
Partial Public Module mdlReports
    Public Function gp_PrintReportNET(ByVal pDestination As String, ByVal pReportPath As String, ByVal pSelectionFormula As String, ByVal pCount As Object,
                                      ByVal pNames As Object, ByVal pValues As Object, Optional ByVal p7 As Object = "", Optional ByVal p8 As Object = False,
                                      Optional ByVal p9 As Object = "", Optional ByVal p10 As Object = False, Optional ByVal pData As Object = Nothing,
                                      Optional ByVal p12 As Object = "", Optional ByVal p13 As Object = False, Optional ByVal p14 As Object = False,
                                      Optional ByVal p15 As Object = "", Optional ByVal p16 As Object = Nothing, Optional ByVal p17 As Object = "",
                                      Optional ByVal p18 As Object = "") As String
        Return "Reports cannot be printed: the report engine is not installed."
    End Function
End Module
