' Answers a lookup request with a JSON array of {"ProjectID": ...} objects. The IDs come from a
' DataTable held in session under the key passed as SnName, and only those starting with the "ids"
' query value are returned. The number of rows written is capped by the NOOFAJAXRECORDS session
' value, or by 30 when it is absent.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Jayrock.Json
Imports Jayrock.Json.Conversion

Public Class ServerEnginesRpt_getProjects
    Inherits System.Web.UI.Page

#Region "  Private Declarations  "

    Private m_ProjectControl As Boolean = False
    Private m_FiltersON As Boolean = False
    Private m_ProjectStatus As Boolean = False
    Private m_InputDataString As String = String.Empty
    Private m_sql As String = String.Empty
    Private m_CurrentEmployeeID As String = String.Empty
    Private m_ProjectFilterList As String = String.Empty
    Private m_currentUserLoggedIn As String = String.Empty
    Private m_cn As OleDbConnection
    Private m_DV As DataView
    Private m_DV1 As DataView
    Private m_dt As DataTable
    Private SnName As String = String.Empty
    Private m_MaxRecords As Int32
#End Region

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        m_InputDataString = Request.QueryString("ids")

        ' A missing or blank prefix ends the request with no body at all, not even an empty array.
        If m_InputDataString Is Nothing OrElse m_InputDataString.Trim = String.Empty Then
            Exit Sub
        End If

        SnName = Request.QueryString("SnName")


      
        If Request.QueryString("flts") IsNot Nothing Then
            m_FiltersON = CBool(Request.QueryString("flts"))
        End If

        If Request.QueryString("psts") IsNot Nothing Then
            m_ProjectStatus = CBool(Request.QueryString("psts"))
        End If

        If Request.QueryString("ceid") IsNot Nothing Then
            m_CurrentEmployeeID = Request.QueryString("ceid")
        End If

        If Request.QueryString("culi") IsNot Nothing Then
            m_currentUserLoggedIn = Request.QueryString("culi")
        End If


        m_cn = CType(Session("cnGlobal"), OleDbConnection)


        If Session(SnName) Is Nothing Then
            Session(SnName) = m_dt
        Else
            m_dt = CType(Session(SnName), DataTable)
        End If

        m_DV = New DataView(m_dt)
        ' Doubling single quotes keeps the prefix inside the filter's string literal. The trailing
        ' % makes this a starts-with match, so "AB" matches "AB100" but not "XAB".
        m_DV.RowFilter = "ID Like '" & m_InputDataString.Replace("'", "''") & "%'"
        m_DV1 = m_DV

        Dim writer As New JsonTextWriter(Response.Output)
        Dim value As String
        Dim i As Integer
        writer.WriteStartArray()
        For i = 0 To m_DV1.Count - 1 Step 1

            writer.WriteStartObject()

            writer.WriteMember("ProjectID")

            ' A DBNull ID is written as an empty string so every object still carries a ProjectID
            ' member.
            If IsDBNull(m_DV(i)("ID")) = False Then
                value = m_DV(i)("ID")
            Else
                value = String.Empty
            End If

            writer.WriteValue(value)

            writer.WriteEndObject()

            Try
                ' The check runs after the object is written, so the cap is inclusive. With no
                ' session value, rows 0 to 29 give 30 objects. With NOOFAJAXRECORDS = 10, rows 0
                ' to 10 give 11 objects.
                If Session("NOOFAJAXRECORDS") Is Nothing Then
                    If i >= 29 Then
                        Exit For
                    End If

                Else
                    If i >= Session("NOOFAJAXRECORDS") Then
                        Exit For
                    End If
                End If
            Catch

            End Try

        Next
        writer.WriteEndArray()

    End Sub

End Class
