' Stand-in for the in-process Crystal report application server objects (CrystalDecisions.ReportAppServer:
' ClientDoc, Controllers, DataDefModel, ReportDefModel), with only the members the program calls.
' A client document works on its ReportDocument of stubs/CrystalReports.vb: parameters added here are
' the report's parameters, its tables are the report's data source tables, its rows are their rows.
Imports CrystalDecisions.ReportAppServer.Controllers
Imports CrystalDecisions.ReportAppServer.DataDefModel

Namespace Global.CrystalDecisions.ReportAppServer.ClientDoc

    Public Class ISCDReportClientDocument
        Public ReadOnly Property DataDefController As DataDefController
        Public ReadOnly Property DatabaseController As DatabaseController
        Public ReadOnly Property ExportOptionsController As New ExportOptionsController
        Public ReadOnly Property RowsetController As ISCRRowsetController

        Friend Sub New(ByVal report As CrystalReports.Engine.ReportDocument)
            DataDefController = New DataDefController(report)
            DatabaseController = New DatabaseController(report)
            RowsetController = New ISCRRowsetController(report)
        End Sub

        ''' <summary>
        ''' Does nothing here, while the Crystal client document's Close closes the report it
        ''' opened.
        ''' </summary>
        Public Sub Close()
        End Sub
    End Class

End Namespace

Namespace Global.CrystalDecisions.ReportAppServer.Controllers

    Public Class DataDefController
        Public ReadOnly Property DataDefinition As New DataDefinition
        Public ReadOnly Property ParameterFieldController As ParameterFieldController
        Public ReadOnly Property ResultFieldController As ResultFieldController

        Friend Sub New(ByVal report As CrystalReports.Engine.ReportDocument)
            ParameterFieldController = New ParameterFieldController(report, DataDefinition)
            ResultFieldController = New ResultFieldController(DataDefinition)
        End Sub
    End Class

    Public Class ParameterFieldController
        Private ReadOnly m_Report As CrystalReports.Engine.ReportDocument
        Private ReadOnly m_Definition As DataDefinition

        Friend Sub New(ByVal report As CrystalReports.Engine.ReportDocument, ByVal definition As DataDefinition)
            m_Report = report
            m_Definition = definition
        End Sub

        Public Sub Add(ByVal field As ParameterField)
            m_Definition.ParameterFields.Add(field)
            m_Report.SetParameterValue(field.Name, Nothing)
        End Sub

        ' The discrete values become the report parameter's value (the report name is that of a subreport; "" is the main report).
        Public Sub SetCurrentValues(ByVal reportName As String, ByVal name As String, ByVal values As Values)
            ' The report name is ignored, so a subreport's values land on the main report's
            ' parameter of that name; Crystal sets them on the named subreport.
            m_Report.SetParameterValue(name, values.Select(Function(v) v.Value).ToList())
        End Sub
    End Class

    Public Class ResultFieldController
        Private ReadOnly m_Definition As DataDefinition

        Friend Sub New(ByVal definition As DataDefinition)
            m_Definition = definition
        End Sub

        Public Sub Add(ByVal index As Integer, ByVal field As Field)
            m_Definition.ResultFields.Insert(index, field)
        End Sub
    End Class

    Public Class DatabaseController
        Private ReadOnly m_Report As CrystalReports.Engine.ReportDocument
        Private ReadOnly m_ConnectionInfos As New ConnectionInfos

        Friend Sub New(ByVal report As CrystalReports.Engine.ReportDocument)
            m_Report = report
        End Sub

        ' The report's data source tables, with their columns as fields.
        Public ReadOnly Property Database As Database
            Get
                Dim db As New Database
                For Each t As CrystalReports.Engine.Table In m_Report.Database.Tables
                    Dim table As New Table With {.Name = t.Name}
                    For Each f In t.Fields
                        table.DataFields.Add(New Field With {.Name = f.Name})
                    Next
                    db.Tables.Add(table)
                Next
                Return db
            End Get
        End Property

        Public Function GetConnectionInfos(ByVal propertyBag As Object) As ConnectionInfos
            ' The property bag is ignored and the list starts empty, holding only connections
            ' passed to ReplaceConnection; Crystal returns the connections the report itself uses.
            Return m_ConnectionInfos
        End Function

        Public Sub ReplaceConnection(ByVal oldConnection As ConnectionInfo, ByVal newConnection As ConnectionInfo, ByVal parameterFields As Fields, ByVal options As Integer)
            ' Only this controller's list changes, with the old connection matched by reference;
            ' the parameter fields and options are ignored and the report's tables are not
            ' reconnected, as Crystal would do.
            Dim index = m_ConnectionInfos.IndexOf(oldConnection)
            If index >= 0 Then
                m_ConnectionInfos(index) = newConnection
            ElseIf Not m_ConnectionInfos.Contains(newConnection) Then
                m_ConnectionInfos.Add(newConnection)
            End If
        End Sub
    End Class

    Public Class ExportOptionsController
        Private ReadOnly m_FormatOptions As New Dictionary(Of ReportDefModel.CrReportExportFormatEnum, Object)

        Public Sub SetFormatOptions(ByVal format As ReportDefModel.CrReportExportFormatEnum, ByVal options As Object)
            ' Options are stored, but no export here reads them, so unlike Crystal's they don't
            ' change the output.
            m_FormatOptions(format) = options
        End Sub
    End Class

    Public Class ISCRRowsetController
        Private ReadOnly m_Report As CrystalReports.Engine.ReportDocument

        Friend Sub New(ByVal report As CrystalReports.Engine.ReportDocument)
            m_Report = report
        End Sub

        ' A cursor over the rows of the report's first data source table.
        Public Function CreateCursor(ByVal groupPath As ISCRGroupPath, ByVal metaData As Object, ByVal batchSize As Integer) As RowsetCursor
            ' The group path, metadata and batch size are ignored; the cursor holds every row of
            ' the first table, or none when the report has no table.
            Dim rows As New List(Of DataRow)
            If m_Report.Database.Tables.Count > 0 Then rows.AddRange(m_Report.Database.Tables(0).Data.Rows.Cast(Of DataRow))
            Return New RowsetCursor(rows)
        End Function
    End Class

    Public Class RowsetCursor
        Private ReadOnly m_Rows As List(Of DataRow)
        Private m_Position As Integer

        Friend Sub New(ByVal rows As List(Of DataRow))
            m_Rows = rows
        End Sub

        Public Sub MoveLast()
            m_Position = m_Rows.Count - 1
        End Sub

        ' The current row's values, followed by its position (-1 when there are no rows).
        Public ReadOnly Property CurrentRecord As List(Of Object)
            Get
                Dim record As New List(Of Object)
                If m_Position >= 0 AndAlso m_Position < m_Rows.Count Then record.AddRange(m_Rows(m_Position).ItemArray)
                record.Add(If(m_Rows.Count = 0, -1, m_Position))
                Return record
            End Get
        End Property
    End Class

End Namespace

Namespace Global.CrystalDecisions.ReportAppServer.DataDefModel

    Public Interface ISCRGroupPath
    End Interface

    Public Enum CrFieldValueTypeEnum
        crFieldValueTypeStringField
        crFieldValueTypeNumberField
    End Enum

    Public Enum CrParameterFieldTypeEnum
        crParameterFieldTypeReportParameter
    End Enum

    Public Enum CrParameterValueRangeKindEnum
        crParameterValueRangeKindDiscrete
    End Enum

    Public Enum CrFieldDisplayNameTypeEnum
        crFieldDisplayNameName
    End Enum

    Public Enum CeLocale
        ceLocaleEnglish
    End Enum

    Public Class PropertyBag
        Private ReadOnly m_Items As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Default Public Property Item(ByVal key As String) As Object
            Get
                Dim value As Object = Nothing
                m_Items.TryGetValue(key, value)
                Return value
            End Get
            Set(ByVal value As Object)
                m_Items(key) = value
            End Set
        End Property

        Public Property ObjectValue(ByVal key As String) As Object
            Get
                Return Item(key)
            End Get
            Set(ByVal value As Object)
                Item(key) = value
            End Set
        End Property

        Public Sub Add(ByVal key As String, ByVal value As Object)
            m_Items(key) = value
        End Sub

        Public Sub Remove(ByVal key As String)
            m_Items.Remove(key)
        End Sub

        Friend Function Copy() As PropertyBag
            Dim bag As New PropertyBag
            For Each pair In m_Items
                bag.Add(pair.Key, If(TypeOf pair.Value Is PropertyBag, CType(pair.Value, PropertyBag).Copy(), pair.Value))
            Next
            Return bag
        End Function
    End Class

    Public Class ConnectionInfo
        Public Property Attributes As New PropertyBag
        Public Property UserName As String = ""
        Public Property Password As String = ""

        Public Sub CopyTo(ByVal target As ConnectionInfo, ByVal deep As Boolean)
            target.Attributes = If(deep, Attributes.Copy(), Attributes)
            target.UserName = UserName
            target.Password = Password
        End Sub
    End Class

    Public Class ConnectionInfos
        Inherits List(Of ConnectionInfo)
    End Class

    Public Class Field
        Public Property Name As String = ""
    End Class

    Public Class Fields
        Inherits List(Of Field)

        ' Index of the field of that name, -1 when there is none.
        Public Overloads Function Find(ByVal name As String, ByVal nameType As CrFieldDisplayNameTypeEnum, ByVal locale As CeLocale) As Integer
            Return FindIndex(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Public Class ParameterField
        Inherits Field
        Public Property Type As CrFieldValueTypeEnum
        Public Property ParameterType As CrParameterFieldTypeEnum
        Public Property ValueRangeKind As CrParameterValueRangeKindEnum
        Public Property AllowMultiValue As Boolean
        Public Property AllowCustomCurrentValues As Boolean
        Public Property AllowNullValue As Boolean
        Public Property Description As String = ""
    End Class

    Public Class ParameterFieldDiscreteValue
        Public Property Value As Object
    End Class

    Public Class Values
        Inherits List(Of ParameterFieldDiscreteValue)
    End Class

    Public Class Table
        Public Property Name As String = ""
        Public ReadOnly Property DataFields As New Fields
    End Class

    Public Class Tables
        Inherits List(Of Table)

        ' Index of the table of that name, -1 when there is none.
        Public Function FindByAlias(ByVal tableAlias As String) As Integer
            Return FindIndex(Function(t) String.Equals(t.Name, tableAlias, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Public Class Database
        Public ReadOnly Property Tables As New Tables
    End Class

    Public Class DataDefinition
        Public ReadOnly Property ParameterFields As New Fields
        Public ReadOnly Property ResultFields As New Fields
    End Class

End Namespace

Namespace Global.CrystalDecisions.ReportAppServer.ReportDefModel

    Public Enum CrExportPageAreaKindEnum
        crExportPageAreaKindForEachPage
    End Enum

    Public Enum CrReportExportFormatEnum
        crReportExportFormatMSExcel
    End Enum

    Public Class ExcelExportFormatOptions
        Public Property ExportPageAreaPairType As CrExportPageAreaKindEnum
    End Class

End Namespace
