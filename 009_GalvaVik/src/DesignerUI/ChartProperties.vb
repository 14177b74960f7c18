' Supplies the object a property grid edits for a chart's settings. The five public properties are
' plain storage, and their attributes decide how the grid shows them. The PropertySorter type
' converter orders the rows by PropertyOrder, and the shared CHART_PROPERTIES constant puts every
' row in one category. The chart type and legend rows take their editing behaviour from the
' ChartTypeComboBox and YesNo_ComboBox converters.
Imports System
Imports System.Reflection
Imports System.ComponentModel
Imports href.Controls.PropGridEx
Imports TablePropertiesNamespace = GalvaVik.DesignerUI.TableProperties

Namespace DesignerUI
<TypeConverter(GetType(href.Controls.PropGridEx.PropertySorter)), Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Public Class ChartProperties

    ''' <summary>
    ''' These texts are constants because attribute arguments must be compile-time constants.
    ''' Changing one changes the description, and for CHART_PROPERTIES the category, of every
    ''' property that uses it.
    ''' </summary>
    Protected Const CHART_TYPE As String = "Type of the chart"
    Protected Const CHART_TITLE As String = "Title of the chart"
    Protected Const HORIZONTAL_AXIS_LABEL As String = "Horizontal axis label"
    Protected Const VERTICAL_AXIS_LABEL As String = "Vertical axis label"
    Protected Const INCLUDE_LEGEND As String = "Include legend"
    Protected Const LEGEND_TITLE As String = "Legend title"
    Protected Const HORIZONTAL_AXIS_COLUMN As String = "Horizontal axis column"
    Protected Const VERTICAL_AXIS_COLUMN As String = "Vertical axis column"
    Protected Const CHART_PROPERTIES As String = "Chart Properties"
    Protected Const SERIES_NAME As String = "Name of the series"

    ''' <summary>
    ''' The field is typed Object so it can hold whatever value the ChartTypeComboBox converter
    ''' produces. It stays Nothing until the grid assigns it.
    ''' </summary>
    Private _chartType As Object


    ''' <summary>
    ''' Storage for the value of the {Title} attribute
    ''' </summary>
    Private _chartTitle As String = ""

    ''' <summary>
    ''' Storage for the value of the query name title
    ''' </summary>
    Private _chartTitleControlQueryName As String = ""

    ''' <summary>
    ''' Storage for the value of the {Include Legend} attribute
    ''' </summary>
    Private _includeLegend As String

    ''' <summary>
    ''' Storage for the value of the {Series name} attribute
    ''' </summary>
    Private _seriesName As String = ""

    ''' <summary>
    ''' Browsable(True) and ReadOnly(False) restate the grid's defaults. PropertyOrder(1) puts the
    ''' chart type first under the sorter.
    ''' </summary>
    <DisplayName("Chart type"), _
    TypeConverter(GetType(ChartTypeComboBox)), _
    PropertyOrder(1), _
    Browsable(True), _
    [ReadOnly](False), _
    Category(CHART_PROPERTIES), _
    Description(CHART_TYPE)> _
    Public Property ChartType() As Object
        Get
            Return Me._chartType
        End Get

        Set(ByVal Value As Object)
            _chartType = Value
        End Set
    End Property

    ''' <summary>
    ''' DefaultValue("") matches the field's initial value. The grid therefore shows an empty title
    ''' as unmodified, and its Reset restores "".
    ''' </summary>
    <DisplayName("Chart title"), _
           Category(CHART_PROPERTIES), _
           [ReadOnly](False), _
           Browsable(True), _
           DefaultValue(""), _
           PropertyOrder(2), _
           Description(CHART_TITLE)> _
    Public Property ChartTitle() As [String]
        Get
            Return Me._chartTitle
        End Get

        Set(ByVal value As [String])
            _chartTitle = Value
        End Set
    End Property

    ''' <summary>
    ''' This property has the same PropertyOrder(2) and description as ChartTitle and an empty
    ''' DisplayName. The grid lists it as a row with a blank label, and the sorter alone decides how
    ''' it ties with the title.
    ''' </summary>
    <DefaultValue(""), _
            PropertyOrder(2), _
            Description(CHART_TITLE), _
            Category(CHART_PROPERTIES), _
            Browsable(True), _
            [ReadOnly](False), _
            DisplayName("")> _
    Public Property ChartTitleControlQueryName() As [String]
        Get
            Return Me._chartTitleControlQueryName
        End Get

        Set(ByVal value As [String])
            _chartTitleControlQueryName = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other string properties, IncludeLegend has no DefaultValue and its field has no
    ''' initializer. It therefore starts as Nothing rather than "", and the grid can't reset it. It
    ''' is still browsable by default.
    ''' </summary>
    <[ReadOnly](False), _
    Description(INCLUDE_LEGEND), _
    Category(CHART_PROPERTIES), _
    DisplayName(INCLUDE_LEGEND), _
    PropertyOrder(3), _
    TypeConverter(GetType(TablePropertiesNamespace.YesNo_ComboBox))> _
    Public Property IncludeLegend() As [String]
        Get
            Return Me._includeLegend
        End Get

        Set(ByVal value As [String])
            _includeLegend = Value
        End Set
    End Property

    ''' <summary>
    ''' PropertyOrder(4) puts the series name last among the sorted chart properties.
    ''' </summary>
    <[ReadOnly](False), _
    Category(CHART_PROPERTIES), _
    DefaultValue(""), _
    Browsable(True), _
    Description(SERIES_NAME), _
    PropertyOrder(4), _
    DisplayName("Series name")> _
   Public Property SeriesName() As [String]
        Get
            Return Me._seriesName
        End Get

        Set(ByVal Value As [String])
            _seriesName = value
        End Set
    End Property

End Class
End Namespace
