' The program's set-up module, shared by the set-up pages (002) and the main application (004):
' the settings file (INI) read and written in plain VB, the licence checks (no key is made, so
' every key is refused and the program runs as the evaluation copy set up by
' Admin/frmStartupOptions), and the creation of a new data file.
Imports System.IO
Imports System.Web
Imports System.Data.OleDb
Imports System.Text.RegularExpressions

Namespace Global.BQLib

    Public Module TimeLockRegLic

        Public gs_ProdCode As String = ""
        Public gs_ProdFlavor As String = ""     'ENT / PRO
        Public gs_ProdName As String = ""
        Public gvi_NumOfPaidUsers As Short = 0

        Public ReadOnly Property gs_ProdFlavorFullName() As String
            Get
                Select Case gs_ProdFlavor
                    Case "ENT" : Return "Enterprise"
                    Case "PRO" : Return "Professional"
                    Case Else : Return "Basic"
                End Select
            End Get
        End Property

#Region " Settings file "
        ' Value of KeyName in section [AppName] of the INI file; "" when the file, section or key is missing.
        Public Function ff_GetSettings(ByVal AppName As String, ByVal KeyName As String, ByVal filename As String) As String
            If String.IsNullOrEmpty(filename) OrElse Not File.Exists(filename) Then Return ""
            Dim lb_InSection As Boolean = False
            For Each ls_Line As String In File.ReadAllLines(filename)
                ls_Line = ls_Line.Trim
                If ls_Line.StartsWith("[") AndAlso ls_Line.EndsWith("]") Then
                    lb_InSection = String.Equals(ls_Line.Substring(1, ls_Line.Length - 2).Trim, AppName, StringComparison.OrdinalIgnoreCase)
                ElseIf lb_InSection AndAlso ls_Line.IndexOf("=") > 0 AndAlso _
                        String.Equals(ls_Line.Substring(0, ls_Line.IndexOf("=")).Trim, KeyName, StringComparison.OrdinalIgnoreCase) Then
                    Dim ls_Value As String = ls_Line.Substring(ls_Line.IndexOf("=") + 1).Trim
                    If ls_Value.Length > 1 AndAlso ls_Value.StartsWith("""") AndAlso ls_Value.EndsWith("""") Then
                        ls_Value = ls_Value.Substring(1, ls_Value.Length - 2)
                    End If
                    Return ls_Value
                End If
            Next
            Return ""
        End Function

        ' Sets KeyName=pValue in section [AppName], adding the section, the key, the file and its folder as needed.
        Public Sub ff_WriteSettings(ByVal AppName As String, ByVal KeyName As String, ByVal pValue As String, ByVal filename As String)
            Dim lst_Lines As New List(Of String)
            If File.Exists(filename) Then
                lst_Lines.AddRange(File.ReadAllLines(filename))
            ElseIf Path.GetDirectoryName(filename) <> "" Then
                Directory.CreateDirectory(Path.GetDirectoryName(filename))
            End If

            Dim li_Section As Integer = -1
            Dim li_Insert As Integer = -1
            For i As Integer = 0 To lst_Lines.Count - 1
                Dim ls_Line As String = lst_Lines(i).Trim
                If ls_Line.StartsWith("[") AndAlso ls_Line.EndsWith("]") Then
                    If li_Section >= 0 Then Exit For
                    If String.Equals(ls_Line.Substring(1, ls_Line.Length - 2).Trim, AppName, StringComparison.OrdinalIgnoreCase) Then
                        li_Section = i
                        li_Insert = i + 1
                    End If
                ElseIf li_Section >= 0 AndAlso ls_Line <> "" Then
                    If ls_Line.IndexOf("=") > 0 AndAlso _
                            String.Equals(ls_Line.Substring(0, ls_Line.IndexOf("=")).Trim, KeyName, StringComparison.OrdinalIgnoreCase) Then
                        lst_Lines(i) = ls_Line.Substring(0, ls_Line.IndexOf("=")).Trim & "=" & pValue
                        File.WriteAllLines(filename, lst_Lines.ToArray)
                        Exit Sub
                    End If
                    li_Insert = i + 1
                End If
            Next

            If li_Section < 0 Then
                lst_Lines.Add("[" & AppName & "]")
                li_Insert = lst_Lines.Count
            End If
            lst_Lines.Insert(li_Insert, KeyName & "=" & pValue)
            File.WriteAllLines(filename, lst_Lines.ToArray)
        End Sub
#End Region

#Region " Licence "
        ' Licence members: no key scheme is made, so every key is refused.

        ' 0 = licence key valid; anything else = no valid licence.
        Public Function gf_CheckLicensing(ByVal pCN As Object, ByVal pCoName As String, ByVal pProdCode As String, ByVal pProdName As String, ByVal pVersion As String, Optional ByVal pLicKey As String = "") As Integer
            Return 1
        End Function

        ' 0 = valid, 999/1000 = temporary upgrade, anything else = expired.
        Public Function gf_CheckTimeLock(ByVal pCoName As String, ByVal pProdCode As String, ByVal pProdName As String, ByVal pVersion As String) As Integer
            Return 1
        End Function

        Public Function gf_IsRegKeyOK(ByVal pRegKey As String, ByVal pCoName As String, ByVal pProdCode As String, ByVal pVersion As String) As Boolean
            Return False
        End Function
#End Region

#Region " New data file "
        ' Creates database pDBName on SQL server pServer and runs the schema script in it (batches
        ' separated by lines holding only GO): pUserSQLPath, else Setting\NewDataFile.sql beside the page.
        ' pProgressMode "1" = Windows authentication. Returns 0 with the connection string in
        ' pConnString, or an error code with the error message in pConnString.
        Public Function gf_CreateSQLDatabase(ByVal pCoName As String, ByVal pServer As String, ByVal pLogin As String, ByVal pPassword As String, ByVal pDBName As String, ByRef pConnString As String, ByVal pUserSQLPath As String, ByVal pProgressMode As String) As Integer
            Dim ls_Auth As String = ";User ID=" & pLogin & ";Password=" & pPassword
            If pProgressMode = "1" Then ls_Auth = ";Integrated Security = SSPI;"

            Dim ls_Script As String = pUserSQLPath
            If ls_Script = "" Then ls_Script = HttpContext.Current.Server.MapPath(".") & "\Setting\NewDataFile.sql"
            If Not File.Exists(ls_Script) Then
                pConnString = "The script to create the data file (" & ls_Script & ") was not found."
                Return 1
            End If

            Try
                Using cn As New OleDbConnection("Provider=SQLOLEDB;Data Source=" & pServer & ";Initial Catalog=master" & ls_Auth)
                    cn.Open()
                    Using cmd As New OleDbCommand("CREATE DATABASE [" & pDBName.Replace("]", "]]") & "]", cn)
                        cmd.ExecuteNonQuery()
                    End Using
                End Using
            Catch ex As Exception
                pConnString = ex.Message
                Return 2
            End Try

            Dim ls_ConnString As String = "Provider=SQLOLEDB;Data Source=" & pServer & ";Initial Catalog=" & pDBName & ls_Auth
            Try
                Using cn As New OleDbConnection(ls_ConnString)
                    cn.Open()
                    For Each ls_Batch As String In Regex.Split(File.ReadAllText(ls_Script), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                        If ls_Batch.Trim <> "" Then
                            Using cmd As New OleDbCommand(ls_Batch, cn)
                                cmd.ExecuteNonQuery()
                            End Using
                        End If
                    Next
                End Using
            Catch ex As Exception
                pConnString = ex.Message
                Return 3
            End Try
            pConnString = ls_ConnString
            Return 0
        End Function

        ' An Access (JET) data file cannot be made on this server: returns the failure code with its message.
        Public Function gf_CreateAccessDatabase(ByVal pCoName As String, ByVal pDBPath As String, ByRef pConnString As String, ByVal pBackupPath As String) As Integer
            pConnString = "An Access (JET) data file cannot be created on this server; use the SQL provider"
            Return 1
        End Function
#End Region

    End Module

End Namespace
