' Stand-in for System.Web.UI.DataVisualization.Charting (System.Web.DataVisualization), the ASP.NET chart control that
' .NET Framework has and Mono has not: the chart a generated page places (<asp:chart>) and fills with its data source's
' points. It draws no image: it renders its series' points plainly, a table row per point, its label and its value.

''' <summary>
''' The chart web control, rendered as a table of its series' points.
''' </summary>
Public Class Chart
    Inherits WebControl

    Private ReadOnly _series As New SeriesCollection()

    Public Sub New()
        MyBase.New(HtmlTextWriterTag.Table)
    End Sub

    ''' <summary>
    ''' The series, in order.
    ''' </summary>
    Public ReadOnly Property Series() As SeriesCollection
        Get
            Return _series
        End Get
    End Property

    ''' <summary>
    ''' A row per point of each series: its label, then its values.
    ''' </summary>
    Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
        For Each s As Series In _series
            For Each point As DataPoint In s.Points
                writer.RenderBeginTag(HtmlTextWriterTag.Tr)
                writer.RenderBeginTag(HtmlTextWriterTag.Td)
                writer.WriteEncodedText(point.AxisLabel)
                writer.RenderEndTag()
                For Each value As Double In point.YValues
                    writer.RenderBeginTag(HtmlTextWriterTag.Td)
                    writer.WriteEncodedText(value.ToString())
                    writer.RenderEndTag()
                Next
                writer.RenderEndTag()
            Next
        Next
    End Sub
End Class

''' <summary>
''' The chart's series, added by name.
''' </summary>
Public Class SeriesCollection
    Inherits System.Collections.ObjectModel.Collection(Of Series)

    Public Overloads Function Add(ByVal name As String) As Series
        Dim s As New Series With {.Name = name}
        Me.Add(s)
        Return s
    End Function
End Class

''' <summary>
''' A series: its name and its points.
''' </summary>
Public Class Series

    Private ReadOnly _points As New DataPointCollection()

    Public Property Name() As String

    Public ReadOnly Property Points() As DataPointCollection
        Get
            Return _points
        End Get
    End Property
End Class

''' <summary>
''' A series' points.
''' </summary>
Public Class DataPointCollection
    Inherits System.Collections.ObjectModel.Collection(Of DataPoint)

    ''' <summary>
    ''' A point per item of xValue: the item as its label, the item at the same place of each yValues as its values.
    ''' </summary>
    Public Sub DataBindXY(ByVal xValue As System.Collections.IEnumerable, ByVal ParamArray yValues As System.Collections.IEnumerable())
        Dim ys As System.Collections.IEnumerator() = Array.ConvertAll(yValues, Function(y) y.GetEnumerator())
        For Each x As Object In xValue
            Dim point As New DataPoint With {.AxisLabel = Convert.ToString(x)}
            point.YValues = Array.ConvertAll(ys, Function(y) If(y.MoveNext(), Convert.ToDouble(y.Current), 0.0))
            Me.Add(point)
        Next
    End Sub
End Class

''' <summary>
''' A point: its label and its values.
''' </summary>
Public Class DataPoint
    Public Property AxisLabel() As String = ""
    Public Property YValues() As Double() = New Double() {}
End Class
