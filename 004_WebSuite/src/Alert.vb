Option Strict On
Option Explicit On

Imports System.Text.RegularExpressions
Imports System.Web.UI

Public Class Alert

    ''' <summary>
    '''  If you show this message before the page opens, the page will be blank and only the alert will be shown. 
    '''  for single quote it adds slash before quote. it works, but I am not sure how the single quote works inside the javascript.
    ''' <example>Alert.Show(em.Message)</example>
    ''' </summary>
    ''' <param name="pMessage">message to show</param>
    ''' <remarks>Last Updated 4/23/2010</remarks>
    ''' <history>[12/16/09]</history>
    Public Shared Sub Show(ByVal pMessage As String, Optional ByVal AlterBlockName As String = "alert")
        Dim CleanMessage As String = System.Web.HttpUtility.JavaScriptStringEncode(pMessage).Replace("\\n", "\n")

        Dim strScript As String = " <script language=javascript type=text/javascript> alert( " & "'" & CleanMessage & "'" & "); </script> "
        Dim pg As Page = CType(System.Web.HttpContext.Current.CurrentHandler, Page)
        If Not (pg Is Nothing) AndAlso Not pg.ClientScript.IsClientScriptBlockRegistered(AlterBlockName) Then
            pg.ClientScript.RegisterClientScriptBlock(GetType(Alert), AlterBlockName, strScript)
        End If
    End Sub

    ''' <summary>
    ''' Removes single Quotes making sure that not two consecutive single quotes are removed
    ''' </summary>
    Public Shared Function RemoveSingleQuotes(ByVal pStringWithQuotes As String) As String

        Dim singleQuote As Regex = New Regex("(^'|\w'|\s'|!'|@'|#'|\$'|%'|\^'|&'|\*'|\('|\)'|\-'|\+'|='|:'|;'|""'|,'|<'|\.'|>'|/'|\?'|\['|\]'|\{'|\}'|'')([^\']|\z)")
        Dim quotes As MatchCollection = singleQuote.Matches(pStringWithQuotes)
        For i As Integer = 0 To quotes.Count - 1
            pStringWithQuotes = pStringWithQuotes.Replace(quotes(i).Value, quotes(i).Value.Replace("'", "\'"))
        Next

        Return pStringWithQuotes
    End Function


End Class
