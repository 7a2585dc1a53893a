' Stand-in for the Crystal Reports engine (CrystalDecisions.CrystalReports.Engine) and its shared
' types (CrystalDecisions.Shared), with only the members the program calls.
' The .rpt layouts are not in the repository: a report holds what the program hands it (file name,
' selection formula, formula field texts, parameter values, data source tables) and shows or
' exports exactly that as a plain table (HTML; CSV for the Excel format).
Imports System.IO
Imports System.Web
Imports CrystalDecisions.Shared

Namespace Global.CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument
        Implements IDisposable

        Private m_FileName As String = ""
        Private m_Loaded As Boolean
        Private m_ClientDocument As ReportAppServer.ClientDoc.ISCDReportClientDocument
        Public Property RecordSelectionFormula As String = ""
        Public ReadOnly Property Database As New Database
        Public ReadOnly Property DataDefinition As New DataDefinition
        Public ReadOnly Property ReportDefinition As New ReportDefinition
        Public ReadOnly Property ParameterFields As New ParameterFields

        Public ReadOnly Property FileName As String
            Get
                Return m_FileName
            End Get
        End Property

        ' The loaded report itself, Nothing once it is closed.
        Public ReadOnly Property ReportSource As Object
            Get
                Return If(m_Loaded, Me, Nothing)
            End Get
        End Property

        Public ReadOnly Property ReportClientDocument As ReportAppServer.ClientDoc.ISCDReportClientDocument
            Get
                If m_ClientDocument Is Nothing Then m_ClientDocument = New ReportAppServer.ClientDoc.ISCDReportClientDocument(Me)
                Return m_ClientDocument
            End Get
        End Property

        Public Sub Load(ByVal fileName As String)
            ' Only the name is kept: the file is neither read nor checked, so a missing .rpt loads
            ' here, whereas Crystal throws when it can't load the file.
            If String.IsNullOrEmpty(fileName) Then Throw New ArgumentException("Load report failed: no report file name.")
            m_FileName = fileName
            m_Loaded = True
        End Sub

        ' Each DataTable (of a DataSet, or the one given) becomes a table of the report.
        Public Sub SetDataSource(ByVal dataSource As Object)
            Dim tables As New List(Of DataTable)
            If TypeOf dataSource Is DataSet Then
                tables.AddRange(CType(dataSource, DataSet).Tables.Cast(Of DataTable))
            ElseIf TypeOf dataSource Is DataTable Then
                tables.Add(CType(dataSource, DataTable))
            Else
                ' Crystal also takes other sources, such as an IEnumerable of objects or a data
                ' reader; here anything but a DataSet or DataTable throws.
                Throw New ArgumentException("The report data source must be a DataSet or a DataTable.")
            End If
            For Each dt As DataTable In tables
                Database.Tables.RemoveAll(Function(t) t.Name = dt.TableName)
                Database.Tables.Add(New Table(dt))
            Next
        End Sub

        Public Sub SetParameterValue(ByVal name As String, ByVal value As Object)
            Dim field As ParameterField = ParameterFields.Find(Function(p) String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase))
            ' An unknown name adds a new parameter here; Crystal throws for a parameter the report
            ' doesn't define.
            If field Is Nothing Then
                field = New ParameterField With {.Name = name}
                ParameterFields.Add(field)
            End If
            field.Value = value
        End Sub

        Public Sub VerifyDatabase()
            ' Only checks that a report is loaded; no database is contacted, as Crystal would do.
            If Not m_Loaded Then Throw New InvalidOperationException("No report is loaded.")
        End Sub

        Public Sub Export(ByVal options As ExportOptions)
            ExportToDisk(options.ExportFormatType, CType(options.ExportDestinationOptions, DiskFileDestinationOptions).DiskFileName)
        End Sub

        Public Sub ExportToDisk(ByVal format As ExportFormatType, ByVal fileName As String)
            File.WriteAllText(fileName, Render(format))
        End Sub

        Public Function ExportToStream(ByVal format As ExportFormatType) As Stream
            Return New MemoryStream(Encoding.UTF8.GetBytes(Render(format)))
        End Function

        Public Sub Close()
            ' Only marks the report as closed, so ReportSource turns Nothing; tables, parameters
            ' and formulas stay, and nothing is released.
            m_Loaded = False
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        Private Function Render(ByVal format As ExportFormatType) As String
            ' PDF and Word exports come out as HTML text and Excel as CSV, whereas Crystal writes
            ' real files in those formats.
            If format = ExportFormatType.Excel Then Return ToCsv()
            Return "<html><head><meta charset=""utf-8""><title>" & HttpUtility.HtmlEncode(Title) & "</title></head><body>" & ToHtml() & "</body></html>"
        End Function

        Private ReadOnly Property Title As String
            Get
                Return m_FileName.Substring(m_FileName.LastIndexOfAny({"\"c, "/"c}) + 1)
            End Get
        End Property

        ' Name/value pairs: the selection formula, the formula fields and the parameters set.
        Private Function Settings() As List(Of KeyValuePair(Of String, String))
            Dim list As New List(Of KeyValuePair(Of String, String))
            If RecordSelectionFormula <> "" Then list.Add(New KeyValuePair(Of String, String)("Selection", RecordSelectionFormula))
            For Each f As FormulaFieldDefinition In DataDefinition.FormulaFields
                list.Add(New KeyValuePair(Of String, String)(f.Name, f.Text))
            Next
            For Each p As ParameterField In ParameterFields
                Dim values = TryCast(p.Value, IEnumerable)
                list.Add(New KeyValuePair(Of String, String)(p.Name, If(values Is Nothing OrElse TypeOf p.Value Is String, CStr(p.Value), String.Join(", ", values.Cast(Of Object)))))
            Next
            Return list
        End Function

        ' The report as an HTML fragment: its name, a table of its settings, then one table per data table.
        Friend Function ToHtml() As String
            Dim sb As New StringBuilder("<h2>" & HttpUtility.HtmlEncode(Title) & "</h2><table border=""1"">")
            For Each s In Settings()
                sb.Append("<tr><th>" & HttpUtility.HtmlEncode(s.Key) & "</th><td>" & HttpUtility.HtmlEncode(s.Value) & "</td></tr>")
            Next
            sb.Append("</table>")
            For Each t As Table In Database.Tables
                sb.Append("<h3>" & HttpUtility.HtmlEncode(t.Name) & "</h3><table border=""1""><tr>")
                For Each c As DataColumn In t.Data.Columns
                    sb.Append("<th>" & HttpUtility.HtmlEncode(c.ColumnName) & "</th>")
                Next
                sb.Append("</tr>")
                For Each r As DataRow In t.Data.Rows
                    sb.Append("<tr>")
                    For Each v In r.ItemArray
                        sb.Append("<td>" & HttpUtility.HtmlEncode(Convert.ToString(v)) & "</td>")
                    Next
                    sb.Append("</tr>")
                Next
                sb.Append("</table>")
            Next
            Return sb.ToString()
        End Function

        Private Function ToCsv() As String
            Dim sb As New StringBuilder(CsvLine({Title}))
            For Each s In Settings()
                sb.Append(CsvLine({s.Key, s.Value}))
            Next
            For Each t As Table In Database.Tables
                sb.Append(vbCrLf & CsvLine({t.Name}))
                sb.Append(CsvLine(t.Data.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
                For Each r As DataRow In t.Data.Rows
                    sb.Append(CsvLine(r.ItemArray.Select(Function(v) Convert.ToString(v))))
                Next
            Next
            Return sb.ToString()
        End Function

        Private Shared Function CsvLine(ByVal values As IEnumerable(Of String)) As String
            Return String.Join(",", values.Select(Function(v) """" & (v & "").Replace("""", """""") & """")) & vbCrLf
        End Function
    End Class

    Public Class Database
        Public ReadOnly Property Tables As New Tables
    End Class

    Public Class Tables
        Inherits List(Of Table)
    End Class

    Public Class Table
        Public ReadOnly Property Name As String
        Public ReadOnly Property Fields As New DatabaseFieldDefinitions
        Public ReadOnly Property LogOnInfo As New TableLogOnInfo
        Friend ReadOnly Data As DataTable

        Friend Sub New(ByVal dt As DataTable)
            Name = dt.TableName
            Data = dt
            For Each c As DataColumn In dt.Columns
                Fields.Add(New DatabaseFieldDefinition With {.Name = c.ColumnName})
            Next
        End Sub

        Public Sub ApplyLogOnInfo(ByVal info As TableLogOnInfo)
            ' Only the connection info is copied; unlike Crystal, no log-on to a database takes
            ' place.
            LogOnInfo.ConnectionInfo = info.ConnectionInfo
        End Sub
    End Class

    Public Class FieldDefinition
        Public Property Name As String = ""
    End Class

    Public Class DatabaseFieldDefinition
        Inherits FieldDefinition
    End Class

    Public Class DatabaseFieldDefinitions
        Inherits List(Of DatabaseFieldDefinition)

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As DatabaseFieldDefinition
            Get
                Dim field = Find(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
                If field Is Nothing Then Throw New ArgumentException("The table has no field " & name & ".")
                Return field
            End Get
        End Property
    End Class

    Public Class FormulaFieldDefinition
        Inherits FieldDefinition
        Public Property Text As String = ""
    End Class

    ' A formula field is made when the program first sets it (the layout that would declare it is not here).
    Public Class FormulaFieldDefinitions
        Inherits List(Of FormulaFieldDefinition)

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As FormulaFieldDefinition
            Get
                Dim field = Find(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
                If field Is Nothing Then
                    field = New FormulaFieldDefinition With {.Name = name}
                    Add(field)
                End If
                Return field
            End Get
        End Property
    End Class

    Public Class SortField
        Public Property Field As FieldDefinition
        Public Property SortDirection As SortDirection
    End Class

    Public Class SortFields
        Inherits List(Of SortField)
    End Class

    Public Class DataDefinition
        Public ReadOnly Property FormulaFields As New FormulaFieldDefinitions
        ''' <summary>
        ''' Sort fields are kept but never applied: rendered rows follow the data table's own order.
        ''' </summary>
        Public ReadOnly Property SortFields As New SortFields
    End Class

    Public Class ReportDefinition
        ''' <summary>
        ''' Always empty here, because no layout is read, so code that walks areas, sections or
        ''' report objects finds none.
        ''' </summary>
        Public ReadOnly Property Areas As New List(Of Area)
    End Class

    Public Class Area
        Public Property Kind As AreaSectionKind
        Public ReadOnly Property Sections As New List(Of Section)
    End Class

    Public Class Section
        Public Property Height As Integer
        Public ReadOnly Property ReportObjects As New List(Of ReportObject)
    End Class

    Public Class ReportObject
        Public Property Kind As ReportObjectKind
        Public ReadOnly Property ObjectFormat As New ObjectFormat
        Public Property Top As Integer
        Public Property Width As Integer
        Public Property Height As Integer
    End Class

    Public Class ObjectFormat
        Public Property EnableSuppress As Boolean
    End Class

    Public Class FieldObject
        Inherits ReportObject
        Public Property DataSource As FieldDefinition
    End Class

End Namespace

Namespace Global.CrystalDecisions.Shared

    Public Enum ExportFormatType
        PortableDocFormat
        Excel
        WordForWindows
    End Enum

    Public Enum ExportDestinationType
        DiskFile
    End Enum

    Public Enum SortDirection
        AscendingOrder
        DescendingOrder
    End Enum

    Public Enum AreaSectionKind
        Detail
    End Enum

    Public Enum ReportObjectKind
        FieldObject
    End Enum

    Public Class ExportOptions
        Public Property ExportDestinationType As ExportDestinationType
        Public Property ExportFormatType As ExportFormatType
        Public Property ExportDestinationOptions As Object

        Public Shared Function CreateDiskFileDestinationOptions() As DiskFileDestinationOptions
            Return New DiskFileDestinationOptions
        End Function

        Public Shared Function CreatePdfFormatOptions() As PdfFormatOptions
            Return New PdfFormatOptions
        End Function

        Public Shared Function CreateExcelFormatOptions() As ExcelFormatOptions
            Return New ExcelFormatOptions
        End Function

        Public Shared Function CreatePdfRtfWordFormatOptions() As PdfRtfWordFormatOptions
            Return New PdfRtfWordFormatOptions
        End Function
    End Class

    Public Class DiskFileDestinationOptions
        Public Property DiskFileName As String = ""
    End Class

    Public Class PdfFormatOptions
    End Class

    Public Class ExcelFormatOptions
    End Class

    Public Class PdfRtfWordFormatOptions
    End Class

    Public Class ConnectionInfo
        Public Property ServerName As String = ""
        Public Property Password As String = ""
    End Class

    Public Class TableLogOnInfo
        Public Property ConnectionInfo As New ConnectionInfo
    End Class

    Public Class TableLogOnInfos
        Inherits List(Of TableLogOnInfo)
    End Class

    Public Class ParameterField
        Public Property Name As String = ""
        Public Property Value As Object
    End Class

    Public Class ParameterFields
        Inherits List(Of ParameterField)
    End Class

End Namespace
