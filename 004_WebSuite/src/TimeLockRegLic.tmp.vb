' TEMPORARY: drop this file when the real TimeLockRegLic module (shared file, namespace BQLib) merges.
' Only the shapes 004 calls; no settings are read or written and every licence check refuses.
Namespace Global.BQLib
    Public Module TimeLockRegLic
        Public gvi_NumOfPaidUsers As Short = 0
        Public gs_ProdFlavor As String = ""
        Public gs_ProdFlavorFullName As String = ""
        Public gs_ProdCode As String = ""
        Public gs_ProdName As String = ""

        Public Function ff_GetSettings(ByVal pSection As String, ByVal pKey As String, ByVal pFile As String) As String
            Return ""
        End Function

        Public Sub ff_WriteSettings(ByVal pSection As String, ByVal pKey As String, ByVal pValue As String, ByVal pFile As String)
        End Sub

        Public Function gf_IsRegKeyOK(ByVal pKey As String, ByVal pCoName As String, ByVal pProdCode As String, ByVal pVersion As String) As Boolean
            Return False
        End Function

        Public Function gf_CheckLicensing(ByVal pCn As Object, ByVal pCoName As String, ByVal pProdCode As String, ByVal pProdName As String, ByVal pVersion As String, ByVal pLicKey As String) As Integer
            Return -1
        End Function
    End Module
End Namespace
