' Stand-in for the Windows Forms chart control (System.Windows.Forms.DataVisualization.Charting): the chart, its areas,
' series, points, titles and legends as the designer's chart wizard sets them up, held in collections that keep them.
' DataBind adds a point per row of the data source's first table (the X member as the point's axis label, the Y member as
' its value). A renderer is not rebuilt: the chart draws its outline and titles only.
Imports System.Collections.ObjectModel
Imports System.Windows.Forms

Namespace System.Windows.Forms.DataVisualization.Charting

    Public Enum ChartColorPalette
        None
        Bright
        Grayscale
        Excel
        Light
        Pastel
        EarthTones
        SemiTransparent
        Berry
        Chocolate
        Fire
        SeaGreen
        BrightPastel
    End Enum

    ''' <summary>
    ''' Only four chart types, numbered from 0, so an integer cast gives a different type than in
    ''' the library, where for example Point is 0 and Column is 10.
    ''' </summary>
    Public Enum SeriesChartType
        Column
        Bar
        Line
        Pie
    End Enum

    Public Enum MarkerStyle
        None
    End Enum

    Public Enum GradientStyle
        None
    End Enum

    Public Enum ChartHatchStyle
        None
    End Enum

    Public Enum AntiAliasingStyles
        All
    End Enum

    Public Enum LabelOutsidePlotAreaStyle
        Yes
    End Enum

    ''' <summary>Elements kept in order and found by name (an element added by name gets that name).</summary>
    Public Class ChartNamedElementCollection(Of T As {ChartNamedElement, New})
        Inherits Collection(Of T)

        ''' <summary>
        ''' Names are not checked here, so duplicates are accepted, unlike the library, which throws
        ''' ArgumentException for a name already in use.
        ''' </summary>
        Public Overloads Function Add(name As String) As T
            Dim element As New T()
            element.Name = name
            Add(element)
            Return element
        End Function

        Default Public Overloads ReadOnly Property Item(name As String) As T
            Get
                For Each element As T In Me
                    If element.Name = name Then Return element
                Next
                Throw New ArgumentException("No chart element is named " & name & ".")
            End Get
        End Property
    End Class

    Public Class ChartNamedElement
        Public Property Name As String
    End Class

    Public Class Chart
        Inherits Control

        Public ReadOnly Property ChartAreas As New ChartNamedElementCollection(Of ChartArea)
        Public ReadOnly Property Series As New ChartNamedElementCollection(Of Series)
        Public ReadOnly Property Titles As New ChartNamedElementCollection(Of Title)
        Public ReadOnly Property Legends As New ChartNamedElementCollection(Of Legend)
        Public Property DataSource As Object
        Public Property AntiAliasing As AntiAliasingStyles

        ''' <summary>Each series gets a point per row of the data source's first table.</summary>
        Public Sub DataBind()
            ' A source other than a DataSet or DataTable fails the cast here, whereas the library
            ' also binds to other sources such as a DataView.
            Dim table As DataTable = If(TypeOf DataSource Is DataSet, CType(DataSource, DataSet).Tables(0), CType(DataSource, DataTable))
            For Each s As Series In Series
                s.Points.Clear()
                For Each row As DataRow In table.Rows
                    Dim point As New DataPoint()
                    If Not String.IsNullOrEmpty(s.XValueMember) Then point.AxisLabel = Convert.ToString(row(s.XValueMember))
                    ' YValueMembers is read as one column name, whereas the library accepts a
                    ' comma-separated list that gives a point several Y values.
                    point.YValues = {Convert.ToDouble(row(s.YValueMembers))}
                    s.Points.Add(point)
                Next
            Next
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.DrawRectangle(Pens.Gray, 0, 0, Width - 1, Height - 1)
            Dim y As Single = 2
            For Each t As Title In Titles
                e.Graphics.DrawString(t.Text, t.Font, Brushes.Black, 2, y)
                y += t.Font.Height
            Next
        End Sub
    End Class

    Public Class ChartArea
        Inherits ChartNamedElement

        Public ReadOnly Property AxisX As New Axis
        Public ReadOnly Property AxisY As New Axis
        Public Property BackColor As Color
    End Class

    Public Class Axis
        Public ReadOnly Property MajorGrid As New Grid
        Public ReadOnly Property MajorTickMark As New TickMark
        Public ReadOnly Property LabelStyle As New LabelStyle
        Public Property LineColor As Color
        Public Property Title As String = ""
        Public Property TitleForeColor As Color
        Public Property TitleFont As New Font(FontFamily.GenericSansSerif, 8)
        Public Property LabelAutoFitMinFontSize As Integer
        Public Property LabelAutoFitMaxFontSize As Integer
        Public Property IsLabelAutoFit As Boolean = True
        Public Property Interval As Double
    End Class

    Public Class Grid
        Public Property LineColor As Color
    End Class

    Public Class TickMark
        Inherits Grid
    End Class

    Public Class LabelStyle
        Public Property ForeColor As Color
        Public Property Font As New Font(FontFamily.GenericSansSerif, 8)
        Public Property Format As String = ""
        Public Property Enabled As Boolean = True
        Public Property Angle As Integer
    End Class

    Public Class Title
        Inherits ChartNamedElement

        Public Property Text As String = ""
        Public Property ForeColor As Color
        Public Property Font As New Font(FontFamily.GenericSansSerif, 8)
    End Class

    Public Class Legend
        Inherits ChartNamedElement

        Public Property Title As String = ""
        Public Property TitleFont As New Font(FontFamily.GenericSansSerif, 8)
        Public Property TitleForeColor As Color
        Public Property ForeColor As Color
        Public Property Font As New Font(FontFamily.GenericSansSerif, 8)
    End Class

    ''' <summary>What a series and each of its points are drawn with.</summary>
    Public Class DataPointCustomProperties
        Inherits ChartNamedElement

        Public Property Color As Color
        Public Property BackSecondaryColor As Color
        Public Property BackGradientStyle As GradientStyle
        Public Property BackHatchStyle As ChartHatchStyle
        Public Property BorderColor As Color
        Public Property BorderWidth As Integer = 1
        Public Property Font As New Font(FontFamily.GenericSansSerif, 8)
        Public Property LabelForeColor As Color
        Public Property Label As String = ""
        Public Property LegendText As String = ""
        Public Property AxisLabel As String = ""
        Public Property MarkerStyle As MarkerStyle
        Public Property CustomProperties As String = ""
    End Class

    Public Class DataPoint
        Inherits DataPointCustomProperties

        Public Property YValues As Double() = {0}
    End Class

    Public Class Series
        Inherits DataPointCustomProperties

        Public ReadOnly Property Points As New Collection(Of DataPoint)
        Public ReadOnly Property SmartLabelStyle As New SmartLabelStyle
        Public Property ChartArea As String = ""
        Public Property ChartType As SeriesChartType
        Public Property Palette As ChartColorPalette
        Public Property XValueMember As String = ""
        Public Property YValueMembers As String = ""
    End Class

    Public Class SmartLabelStyle
        Public Property AllowOutsidePlotArea As LabelOutsidePlotAreaStyle
    End Class

End Namespace
