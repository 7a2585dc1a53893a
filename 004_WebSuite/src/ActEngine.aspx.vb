' Answers a prefix lookup with JSON: it takes the "ids" query value, escapes it, and uses it as an
' ID prefix filter over a DataTable held in session under the key named by the "SnName" query
' value. Each matching row goes out as an object holding only its ID, written straight into the
' response as a JSON array. Session also supplies the optional "NOOFAJAXRECORDS" cap on how many
' objects are written.
Imports System.Data.OleDb
Imports System.Data
Imports Jayrock.Json
Public Class ServerEngines_ActEngine
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Rows to search, read from session on each request rather than loaded here.
    ''' </summary>
    Private m_dt As DataTable
    Private m_InputDataString As String = String.Empty
    Private m_Sql As String = String.Empty
    Private m_lsCount As String = String.Empty
    Private m_budgetID As String = String.Empty
    Private m_projectID As String = String.Empty
    Private m_CurrentUserLogedIn As String = String.Empty
    Private m_FilterList As String = String.Empty
    Private m_FiltersON As Boolean = False
    Private m_ProjectControl As Boolean = False
    Private m_MaxRecords As Integer
    Private m_currentUserLoggedIn As String = String.Empty
    Private m_TableName As String = String.Empty
    Private m_Cn As OleDbConnection
    Private m_DV As DataView
    Private m_DV1 As DataView
    Private SnName As String = String.Empty

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        m_Cn = Session("cnGlobal")

        m_InputDataString = Request.QueryString.Item("ids")

        If m_InputDataString Is Nothing OrElse m_InputDataString.Trim = String.Empty Then
            Exit Sub
        End If
        ' Doubling single quotes keeps the input inside the quoted literal of the RowFilter
        ' expression built below.
        m_InputDataString = m_InputDataString.Replace("'", "''")
        ''-----------------------------Added to avoid special chars entry into db.---
        m_InputDataString = m_InputDataString.Replace("[", "")
        m_InputDataString = m_InputDataString.Replace("]", "")
        ''--------------------------------------------------------------
        If m_InputDataString.Length <= 0 Then
            Exit Sub
        End If
        m_MaxRecords = 1000

        SnName = Request.QueryString("SnName")

        If Not Request.QueryString("flts") Is Nothing Then
            m_FiltersON = CType(Request.QueryString("flts").Trim, Boolean)
        End If
        If Not Request.QueryString.Item("cpid") Is Nothing Then
            m_projectID = Request.QueryString.Item("cpid").Trim
        End If
        ' Project control stays on unless "pc" is present and non-empty.
        If Not Request.QueryString("pc") Is Nothing AndAlso Request.QueryString("pc") <> "" Then
            m_ProjectControl = CType(Request.QueryString("pc"), Boolean)
        Else
            m_ProjectControl = True
        End If
        If Not Request.QueryString("culi") Is Nothing Then
            m_currentUserLoggedIn = Request.QueryString("culi")
        End If
        If Not Session("MaximumRecords") Is Nothing Then
            m_MaxRecords = CType(Session("MaximumRecords"), Integer)
        End If
        ''----------------------------------
        If Session(SnName) Is Nothing Then
            Session(SnName) = m_dt
        Else
            m_dt = CType(Session(SnName), DataTable)
        End If

        m_DV = New DataView(m_dt)
        ' A trailing % makes this a prefix match: input "AB" gives "ID Like 'AB%'", which matches
        ' "AB12" but not "XAB".
        m_DV.RowFilter = "ID Like '" & CType(m_InputDataString, String) & "%'"
        ' Both names refer to one view, so the count and the row reads below stay in step.
        m_DV1 = m_DV
        Dim lsItem As String
        Dim i As Integer

        '' for optimization  *************************
        Dim writer As JsonWriter = New JsonTextWriter(Response.Output)
        writer.WriteStartArray()
        For i = 0 To m_DV1.Count - 1
            writer.WriteStartObject()
            writer.WriteMember("ID")
            ' Null IDs are written as empty strings, so each object keeps an ID member.
            If Not IsDBNull(m_DV(i).Item("ID")) Then
                lsItem = CType(m_DV(i).Item("ID"), String)
            Else
                lsItem = String.Empty
            End If

            writer.WriteValue(lsItem)
            writer.WriteEndObject()
            ' The cap check runs after each object is written, so with no session value the array
            ' stops at 30 entries. Any exception from comparing against the session value is
            ' swallowed and the loop goes on.
            Try
                If Session("NOOFAJAXRECORDS") Is Nothing Then
                    If i >= 29 Then    ' if control reaching here means its source string is satisfied so showing only first 30 records
                        Exit For
                    End If
                ElseIf i >= Session("NOOFAJAXRECORDS") Then
                    Exit For
                End If
            Catch
            End Try
        Next
        writer.WriteEndArray()

    End Sub
End Class
