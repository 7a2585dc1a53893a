' Stand-in for the ASP.NET chart control (System.Web.UI.DataVisualization.Charting, System.Web.DataVisualization.dll),
' which Mono lacks, with only the members the program calls. It draws no picture: it renders each series
' as a plain HTML table of its points (X, Y, label). Series, chart areas and points are made on first use
' by name or index, as the page markup that would declare them is not here.
Imports System.Web.UI

Namespace Global.System.Web.UI.DataVisualization.Charting

    Public Class Chart
        Inherits System.Web.UI.WebControls.WebControl

        Public Property DataSource As Object
        Public ReadOnly Property Series As New SeriesCollection
        Public ReadOnly Property ChartAreas As New ChartAreaCollection

        ' Fills each series that names its data members (XValueMember, YValueMembers) from the rows of the data source.
        Public Overrides Sub DataBind()
            MyBase.DataBind()
            ' Only a DataView or a DataTable is bound here; the library's Chart also binds from
            ' other enumerables and data readers, which this stub skips, leaving every series as
            ' it was.
            Dim table As DataTable = If(TypeOf DataSource Is DataView, CType(DataSource, DataView).ToTable(), TryCast(DataSource, DataTable))
            If table Is Nothing Then Return
            For Each s As Series In Series.All
                If String.IsNullOrEmpty(s.YValueMembers) Then Continue For
                s.Points.Clear()
                For Each row As DataRow In table.Rows
                    Dim point As New DataPoint
                    point.SetValueXY(If(String.IsNullOrEmpty(s.XValueMember), s.Points.Count + 1, row(s.XValueMember)),
                                     s.YValueMembers.Split(","c).Select(Function(m) row(m.Trim())).ToArray())
                    s.Points.Add(point)
                Next
            Next
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            writer.Write("<table id=""" & ClientID & """ border=""1""><tr><th>Series</th><th>X</th><th>Y</th><th>Label</th></tr>")
            For Each s As Series In Series.All
                For Each p As DataPoint In s.Points
                    writer.Write("<tr><td>" & HttpUtility.HtmlEncode(s.Name) & "</td><td>" & HttpUtility.HtmlEncode(Convert.ToString(p.XValue)) &
                                 "</td><td>" & HttpUtility.HtmlEncode(String.Join(", ", p.YValues)) & "</td><td>" &
                                 HttpUtility.HtmlEncode(If(p.Label <> "", p.Label, p.ToolTip)) & "</td></tr>")
                Next
            Next
            writer.Write("</table>")
        End Sub
    End Class

    Public Class Series
        Public Property Name As String = ""
        Public Property XValueMember As String = ""
        Public Property YValueMembers As String = ""
        Public Property ToolTip As String = ""
        Public ReadOnly Property Points As New DataPointCollection
    End Class

    Public Class SeriesCollection
        Friend ReadOnly All As New List(Of Series)

        Default Public ReadOnly Property Item(ByVal name As String) As Series
            Get
                Dim s = All.Find(Function(x) x.Name = name)
                If s Is Nothing Then
                    s = New Series With {.Name = name}
                    All.Add(s)
                End If
                Return s
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Series
            Get
                While All.Count <= index
                    All.Add(New Series With {.Name = "Series" & (All.Count + 1)})
                End While
                Return All(index)
            End Get
        End Property
    End Class

    Public Class DataPoint
        Public Property XValue As Object
        Public Property YValues As Double() = {}
        Public Property ToolTip As String = ""
        Public Property Label As String = ""
        ''' <summary>
        ''' Kept but never read: Render writes a point's Label, or failing that its ToolTip, so
        ''' turning this on does not write the Y value as a label as the library's chart does.
        ''' </summary>
        Public Property IsValueShownAsLabel As Boolean

        Public Sub SetValueXY(ByVal xValue As Object, ByVal ParamArray yValue() As Object)
            Me.XValue = xValue
            YValues = yValue.Select(Function(y) If(IsDBNull(y) OrElse y Is Nothing, 0.0, Convert.ToDouble(y))).ToArray()
        End Sub
    End Class

    Public Class DataPointCollection
        Inherits List(Of DataPoint)

        Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As DataPoint
            Get
                While Count <= index
                    Add(New DataPoint)
                End While
                Return MyBase.Item(index)
            End Get
        End Property
    End Class

    Public Class ChartArea
        Public ReadOnly Property AxisX As New Axis
        Public ReadOnly Property AxisY As New Axis
    End Class

    Public Class ChartAreaCollection
        Private ReadOnly m_Areas As New Dictionary(Of String, ChartArea)

        Default Public ReadOnly Property Item(ByVal name As String) As ChartArea
            Get
                If Not m_Areas.ContainsKey(name) Then m_Areas(name) = New ChartArea
                Return m_Areas(name)
            End Get
        End Property
    End Class

    Public Class Axis
        Public ReadOnly Property MajorGrid As New Grid
    End Class

    Public Class Grid
        Public Property Enabled As Boolean = True
        Public Property LineColor As System.Drawing.Color
    End Class

End Namespace
