' Adds four string properties to the base chart properties: labels for the horizontal and vertical
' axes, and the columns that feed each axis. A property grid shows them under "Chart Properties".
' Each property simply reads and writes its own backing field. The PropertySorter converter
' arranges the grid entries by their PropertyOrder values.
Imports System.ComponentModel
Imports href.Controls.PropGridEx

Namespace DesignerUI
    ''' <summary>
    ''' PropertySorter uses the PropertyOrder attributes to place these entries; without it the grid
    ''' falls back to its own ordering.
    ''' </summary>
    <TypeConverter(GetType(PropertySorter)), _
    System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class SpecialChartProperties
        Inherits ChartProperties

        ''' <summary>
        ''' All four fields start as "", which matches DefaultValue(""), so a new instance shows as
        ''' unmodified and the grid's reset returns to "".
        ''' </summary>
        Private _horizontalAxisName As String = ""
        Private _verticalAxisName As String = ""
        Private _horizontalAxisColumn As String = ""
        Private _verticalAxisColumn As String = ""

        <Category("Chart Properties"), _
        Browsable(True), _
        DefaultValue(""), _
        PropertyOrder(5), _
        Description("Horizontal axis label"), _
        DisplayName("Horizontal axis label"), _
        [ReadOnly](False)> _
        Public Property HorizontalAxisName() As String
            Get
                Return _horizontalAxisName
            End Get
            Set(ByVal Value As String)
                _horizontalAxisName = Value
            End Set
        End Property

        <Category("Chart Properties"), _
        Browsable(True), _
        DefaultValue(""), _
        PropertyOrder(6), _
        Description("Vertical axis label"), _
        DisplayName("Vertical axis label"), _
        [ReadOnly](False)> _
        Public Property VerticalAxisName() As String
            Get
                Return _verticalAxisName
            End Get
            Set(ByVal Value As String)
                _verticalAxisName = Value
            End Set
        End Property

        <Category("Chart Properties"), _
        Browsable(True), _
        DefaultValue(""), _
        PropertyOrder(7), _
        Description("Horizontal axis column"), _
        DisplayName("Horizontal axis column"), _
        [ReadOnly](False)> _
        Public Property HorizontalAxisColumn() As String
            Get
                Return _horizontalAxisColumn
            End Get
            Set(ByVal Value As String)
                ' The value is stored as given, with no trimming or check that the column exists.
                _horizontalAxisColumn = Value
            End Set
        End Property

        <Category("Chart Properties"), _
        Browsable(True), _
        DefaultValue(""), _
        PropertyOrder(8), _
        Description("Vertical axis column"), _
        DisplayName("Vertical axis column"), _
        [ReadOnly](False)> _
        Public Property VerticalAxisColumn() As String
            Get
                Return _verticalAxisColumn
            End Get
            Set(ByVal Value As String)
                _verticalAxisColumn = Value
            End Set
        End Property

    End Class
End Namespace
