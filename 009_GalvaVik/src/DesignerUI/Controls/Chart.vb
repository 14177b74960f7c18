' Defines the property-grid views for chart components and a date pagination component, plus
' drop-down converters for their properties. Each view wraps a ComponentAttributeGroup. Its
' constructor scans the definition's compositors for data sources, and for pagination also chart
' controls, that sit in the same control and item template. It pushes those names into shared
' converter lists, so whichever view was built last decides what the drop-downs offer. Colour,
' palette and font setters keep the first assignment as-is, but any later one also switches
' UseDefaultColorScheme off in the component's passthrough attributes.
Imports System
Imports GalvaVik.Designer.Cdf
Imports System.ComponentModel
Imports System.Reflection
Imports GalvaVik.DesignerUI

Namespace DesignerUI.Controls


''' <summary>
''' Marker attribute with no members; only its presence on a property, such as ChartType below,
''' carries meaning.
''' </summary>
Public Class ShowRereshProperty
   Inherits Attribute
End Class

''' <summary>
''' Base property set for every chart view; the per-chart subclasses add, hide or override
''' properties so each chart type shows its own grid entries.
''' </summary>
<Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class BaseChart
   Inherits System.Web.UI.DataVisualization.Charting.Chart

   ''' <summary>
   ''' The wrapped component; protected so subclass setters such as InternalLabelColor can write
   ''' passthrough attributes to it.
   ''' </summary>
   Protected comp As ComponentAttributeGroup
   Private usePalette As Boolean
   Private showInside As String
   Private compDef As ComponentDefinition
   ''' <summary>
   ''' Object-typed backing stores start as Nothing, which is how each setter tells its first
   ''' assignment apart from a later user change.
   ''' </summary>
   Private _Color As Object
   Private _Palette As Object
   Private _GridColor As Object
   Private _BackgroundColor As Object
   Private _FontType As Object
   Private _FontColor As Object

   ''' <summary>
   ''' Builds the data source list from compositors of type "DataSource" that share both
   ''' InsideControl and InsideItemTemplate with this component, so only sources in the same
   ''' container are offered.
   ''' </summary>
   Public Sub New(ByVal comp As ComponentAttributeGroup, ByVal compDef As ComponentDefinition)
      Me.comp = comp
      Me.compDef = compDef

      Dim compositorslist1() As ComponentAttributeGroup = Me.compDef.GetCompositors("")
      Dim datasources As New List(Of String)

      ' Convert.ToBoolean accepts "True" or "False" in any letter case and throws FormatException
      ' for any other text, so a malformed stored value fails construction here.
      usePalette = Convert.ToBoolean(Me.comp.GetPropertyString("UsePalette", True, "True"))
      showInside = Me.comp.GetPropertyString("ShowInsideBar", True, "True")

      Dim compositors() As ComponentAttributeGroup = compDef.GetCompositors("")
      Dim compositor As ComponentAttributeGroup
      For Each compositor In compositors
         If compositor.Type = "DataSource" Then ' Data source
            If compositor.InsideControl = comp.InsideControl Then
               If compositor.InsideItemTemplate = comp.InsideItemTemplate Then
                  datasources.Add(compositor.Name)
               End If
            End If
         End If
      Next
      ' The list is handed to the converter class itself rather than an instance, so building
      ' another view replaces what this one's Data source name drop-down offers.
      DataSouceListConverter.SetDataSources(datasources.ToArray)
      ' Records the stored chart type in ChartTypeConverter's shared field; this must happen
      ' before the grid asks for ChartType choices, which depend on it.
      ChartTypeConverter.originalChartType = comp.GetPropertyString("ChartType", False, Nothing)
   End Sub

   ''' <summary>
   ''' Choices come from ChartTypeConverter, which offers only multi-series or only single-series
   ''' types depending on the chart type recorded at construction.
   ''' </summary>
   <ShowRereshFormula()> <ShowRereshProperty()>
   <TypeConverter(GetType(ChartTypeConverter))> _
   <Description("The type of control to display."), DisplayName("Control type"), CategoryAttribute("[Application generation]")>
   Public Property ChartType() As Object = ""

   ''' <summary>
   ''' Offers the names collected by the constructor for same-container data sources.
   ''' </summary>
   <TypeConverter(GetType(DataSouceListConverter))> _
   <ShowRereshDataSource()> _
      <Description("Name of the data source."), DisplayName("Data source name"), CategoryAttribute("[Application generation]")> _
   Public Property DataSourceName() As Object = ""

   <Description("Apply default color scheme according to the settings of Application Generation Option.")> _
   <DisplayName("Use default color scheme")> <Category("[Application generation]")> _
    Public Property UseDefaultColorScheme() As Boolean

   <Description("Show largest value first. (Non-time interval charts only.)")> _
   <DisplayName("Show largest first")> <Category("[Application generation]")> _
   Public Property LargestFirst() As Boolean

   <Description("The format for the label string such as '00.0%'."), DisplayName("Label format")> <CategoryAttribute("[Application generation]")> _
    Public Property LabelFormat() As String

   ''' <summary>
   ''' The getter unboxes the stored value; before any assignment the store is Nothing, so the
   ''' default Color structure comes back.
   ''' </summary>
   <Description("The color of the bar, column, or line."), DisplayName("Color")> <Category("[Application generation]")> _
   Public Property Color() As Global.System.Drawing.Color
      Get
         Return CType(Me._Color, Global.System.Drawing.Color)
      End Get
      Set(ByVal value As Global.System.Drawing.Color)
         ' The first assignment, typically the initial load, only stores the value; every later
         ' one also marks the default colour scheme as off.
         If (Me._Color Is Nothing) Then
            Me._Color = value
         Else
            Me._Color = value
            ' The passthrough attribute on comp is written before the local flag, so the component
            ' keeps the choice even though this view only holds a copy.
            comp.CreateOrUpdatePassthroughAttribute("UseDefaultColorScheme", "False")
            Me.UseDefaultColorScheme = False
         End If

      End Set
   End Property

   ''' <summary>
   ''' Shadows the base Chart.Palette; values live in _Palette and are never passed to the
   ''' underlying chart control's own Palette.
   ''' </summary>
   <Description("The palette of the bar, column, or pie."), DisplayName("Palette")> <Category("[Application generation]")> _
    Public Shadows Property Palette() As Global.System.Web.UI.DataVisualization.Charting.ChartColorPalette
      Get
         Return CType(Me._Palette, Global.System.Web.UI.DataVisualization.Charting.ChartColorPalette)
      End Get
      Set(ByVal value As Global.System.Web.UI.DataVisualization.Charting.ChartColorPalette)
         If (Me._Palette Is Nothing) Then
            Me._Palette = value
         Else
            Me._Palette = value
            comp.CreateOrUpdatePassthroughAttribute("UseDefaultColorScheme", "False")
            Me.UseDefaultColorScheme = False
         End If

      End Set
   End Property

   <Description("Show percentage instead of actual value."), DisplayName("Show percentage")> <CategoryAttribute("[Application generation]")> _
   Public Property GeneratePercentage() As Boolean

   <Description("Add customer properties for the charts."), DisplayName("Custom properties")> <CategoryAttribute("[Application generation]")> _
   Public Property CustomProperties() As String

   <Description("Specifies the color of the chart grid lines."), DisplayName("Grid color")> <Category("[Application generation]")> _
   Public Property GridColor() As Global.System.Drawing.Color
      Get
         Return CType(Me._GridColor, Global.System.Drawing.Color)
      End Get
      Set(ByVal value As Global.System.Drawing.Color)
         If (Me._GridColor Is Nothing) Then
            Me._GridColor = value
         Else
            Me._GridColor = value
            comp.CreateOrUpdatePassthroughAttribute("UseDefaultColorScheme", "False")
            Me.UseDefaultColorScheme = False
         End If
      End Set
   End Property

   <Description("Specifies background color of the chart."), DisplayName("Background color")> <CategoryAttribute("[Application generation]")> _
   Public Property BackgroundColor() As Global.System.Drawing.Color
      Get
         Return CType(Me._BackgroundColor, Global.System.Drawing.Color)
      End Get
      Set(ByVal value As Global.System.Drawing.Color)
         If (Me._BackgroundColor Is Nothing) Then
            Me._BackgroundColor = value
         Else
            Me._BackgroundColor = value
            comp.CreateOrUpdatePassthroughAttribute("UseDefaultColorScheme", "False")
            Me.UseDefaultColorScheme = False
         End If
      End Set
   End Property

   ''' <summary>
   ''' Shows the semicolon-separated role list through PropertyUITypeEditor.
   ''' </summary>
   <Category("[Application generation]")> _
   <Description("A semi-colon (';') separated list of permitted security role names.")> <Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
   <DisplayName("Security")> Public Property Security() As Object
      Get
         ' Recomputed from comp on every read, and the setter stores nothing, so the grid always
         ' shows what comp currently holds.
         Return PropertyGridUtils.GetSecurityText(comp)
      End Get
      Set(ByVal value As Object)
      End Set
   End Property

   ''' <summary>
   ''' Unlike the Color-typed properties, this backing store can become Nothing again: assigning
   ''' Nothing resets it, so the next assignment counts as a first one and leaves
   ''' UseDefaultColorScheme untouched.
   ''' </summary>
   <Description("Specifies font type of the text for the chart."), DisplayName("Font type")> <CategoryAttribute("[Application generation]")> _
   <TypeConverter(GetType(FontTypeConverter))> _
   Public Property FontType() As String
      Get
         Return CType(Me._FontType, String)
      End Get
      Set(ByVal value As String)
         If (Me._FontType Is Nothing) Then
            Me._FontType = value
         Else
            Me._FontType = value
            comp.CreateOrUpdatePassthroughAttribute("UseDefaultColorScheme", "False")
            Me.UseDefaultColorScheme = False
         End If
      End Set
   End Property

   <Description("Specifies font color for the chart."), DisplayName("Font color")> <Category("[Application generation]")>
    Public Property FontColor() As Global.System.Drawing.Color
      Get
         Return CType(Me._FontColor, Global.System.Drawing.Color)
      End Get
      Set(ByVal value As Global.System.Drawing.Color)
         If (Me._FontColor Is Nothing) Then
            Me._FontColor = value
         Else
            Me._FontColor = value
            comp.CreateOrUpdatePassthroughAttribute("UseDefaultColorScheme", "False")
            Me.UseDefaultColorScheme = False
         End If
      End Set
   End Property

   ''' <summary>
   ''' The DefaultValue matches the initializer, so the grid shows these entries as unchanged and
   ''' can reset them to "Default".
   ''' </summary>
   <Description("The font size of the chart title."), DefaultValue("Default"), DisplayName("Chart title font size")> <Category("[Application generation]")> _
   Public Property ChartTitleFontSize() As String = "Default"

   ''' <summary>
   ''' Overridable so Chart_Pie can reuse this slot under a legend-specific display name.
   ''' </summary>
   <Description("The font size of the axis title."), DefaultValue("Default"), DisplayName("Axis label font size")> <CategoryAttribute("[Application generation]")> _
   Public Overridable Property AxisTitleFontSize() As String = "Default"

   <Description("The font size of the scale."), DefaultValue("Default"), DisplayName("Axis scale font size")> <Category("[Application generation]")> _
   Public Overridable Property ScaleFontSize() As String = "Default"

End Class

''' <summary>
''' Line chart view; Bar and Column views derive from it to inherit the palette and inside-label
''' properties.
''' </summary>
<Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class Chart_Line
   Inherits BaseChart

   Public Sub New(ByVal comp As ComponentAttributeGroup, ByVal compDef As ComponentDefinition)
      MyBase.New(comp, compDef)
   End Sub

   <DefaultValue(False)> _
   <Description("Use multicolor palette for Bar, Column or Line chart. Palette is always used for a Pie chart.")> _
         <DisplayName("Use palette")> <Category("[Application generation]")> _
    Public Property UsePalette() As Boolean

   <Description("Indicates what to show inside chart: index labels inside bars or values at bar end or nothing."), _
           DefaultValue("Nothing")> _
   <DisplayName("Show inside bar")> <Category("[Application generation]")> <TypeConverter(GetType(ShowInsideBarConverter))> _
    Public Property ShowInsideBar() As String

   ''' <summary>
   ''' Shadows rather than overrides, so this is a separate property with its own storage; code
   ''' reading ScaleFontSize through a BaseChart reference gets the base value, not this one.
   ''' </summary>
   <DefaultValue("Default"), Description("The font size of the scale."), Category("[Application generation]")> _
   <DisplayName("Axis scale font size")> _
   Public Shadows Property ScaleFontSize() As String = "Default"

   <DefaultValue("Default"), Category("[Application generation]")> _
   <DisplayName("Label inside font size")> <Description("The font size of the internal label.")> _
   Public Property LabelInsideFontSize() As String = "Default"

End Class

''' <summary>
''' Bar chart view: Chart_Line's properties plus bar width and an internal label colour that follows
''' the same first-assignment rule as the base colours.
''' </summary>
<Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class Chart_Bar
   Inherits Chart_Line

   Private _InternalLabelColor As Object

   Public Sub New(ByVal comp As ComponentAttributeGroup, ByVal compDef As ComponentDefinition)
      MyBase.New(comp, compDef)
   End Sub

   <Description("The width of the bar or column."), Category("[Application generation]")> _
   <DisplayName("Bar width")> _
   Public Property BarWidth As Integer

   <CategoryAttribute("[Application generation]"), Description("Internal label color."), _
           DisplayName("Internal label color")> _
   Public Property InternalLabelColor() As Global.System.Drawing.Color
      Get
         Return CType(_InternalLabelColor, Global.System.Drawing.Color)
      End Get
      Set(ByVal value As Global.System.Drawing.Color)
         ' Nothing only until the first assignment; after that every set also turns off the
         ' default colour scheme.
         If _InternalLabelColor Is Nothing Then
            _InternalLabelColor = value
         Else
            _InternalLabelColor = value
            comp.CreateOrUpdatePassthroughAttribute("UseDefaultColorScheme", "False")
            Me.UseDefaultColorScheme = False
         End If
      End Set
   End Property

End Class


''' <summary>
''' Column chart view: adds a label angle and bar width, and hides Chart_Line's UsePalette with its
''' own copy.
''' </summary>
<Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class Chart_Column
   Inherits Chart_Line

   Public Sub New(ByVal comp As ComponentAttributeGroup, ByVal compDef As ComponentDefinition)
      MyBase.New(comp, compDef)
   End Sub

   <Description("The angle at which the font is drawn."), DisplayName("X-Axis label angle")> <Category("[Application generation]")> _
   Public Property XAxisLabelAngle As Integer

   <Description("The width of the bar or column."), DisplayName("Bar width")> <Category("[Application generation]")> _
   Public Property BarWidth As Integer

   ''' <summary>
   ''' Shadows Chart_Line.UsePalette, so values set through a Chart_Column reference are not seen
   ''' through a Chart_Line reference.
   ''' </summary>
   <Category("[Application generation]")> _
   <DisplayName("Use palette")> <DefaultValue(False)> _
   <Description("Use multicolor palette for Bar, Column or Line chart. Palette is always used for a Pie chart.")> _
   Public Shadows Property UsePalette() As Boolean

End Class

''' <summary>
''' Pie chart view; derives straight from BaseChart, so it has none of Chart_Line's palette or
''' inside-bar properties.
''' </summary>
<Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class Chart_Pie
   Inherits BaseChart

   Private _InternalLabelColor As Object

   Public Sub New(ByVal comp As ComponentAttributeGroup, ByVal compDef As ComponentDefinition)
      MyBase.New(comp, compDef)
   End Sub

   <CategoryAttribute("[Application generation]")> _
   <Description("Internal label color."), DisplayName("Internal label color")> _
   Public Property InternalLabelColor() As Global.System.Drawing.Color
      Get
         Return CType(_InternalLabelColor, Global.System.Drawing.Color)
      End Get
      Set(ByVal value As Global.System.Drawing.Color)
         If _InternalLabelColor Is Nothing Then
            _InternalLabelColor = value
         Else
            _InternalLabelColor = value
            comp.CreateOrUpdatePassthroughAttribute("UseDefaultColorScheme", "False")
            Me.UseDefaultColorScheme = False
         End If
      End Set
   End Property

   ''' <summary>
   ''' Overrides rather than shadows, so reads through a BaseChart reference reach this value, shown
   ''' to users as the label font size.
   ''' </summary>
   <Category("[Application generation]")> _
   <DefaultValue("Default")> _
   <DisplayName("Label font size")> <Description("The format for the label string such as '00.0%'.")> _
    Public Overrides Property ScaleFontSize() As String = "Default"

   <Category("[Application generation]")> _
   <DefaultValue("Default")> _
   <DisplayName("Legend title font size")> <Description("The font size of the Legend title")> _
    Public Overrides Property AxisTitleFontSize() As String = "Default"

End Class

''' <summary>
''' Pagination view that pairs a data source with a chart control, the consumer, from the same
''' container.
''' </summary>
<Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class DatePagination
   Inherits UserControl

   Protected compDef As ComponentDefinition
   ''' <summary>
   ''' Starts as an empty string so the first DataSourceName assignment skips the renaming loop in
   ''' the setter.
   ''' </summary>
   Private _DataSourceName As Object = ""
   Private _Consumer As Object = ""

   ''' <summary>
   ''' One pass over the compositors fills both lists; the two tests are independent, so a
   ''' compositor can land in both.
   ''' </summary>
   Public Sub New(ByVal comp As ComponentAttributeGroup, ByVal compDef As ComponentDefinition)
      MyBase.New(comp)
      Me.compDef = compDef

      Dim compositorslist() As ComponentAttributeGroup = compDef.GetCompositors("")
      Dim datasources As New List(Of String)
      Dim chartlist As New List(Of String)
      Dim comp_ As ComponentAttributeGroup
      For Each comp_ In compositorslist
         If comp_.Type = "DataSource" Then ' Data source
            If comp_.InsideControl = comp.InsideControl Then
               If comp_.InsideItemTemplate = comp.InsideItemTemplate Then
                  datasources.Add(comp_.Name)
               End If
            End If
         End If
         ' Chart controls are filtered by the same container rule as data sources.
         If comp_.IsChartControl Then
            If comp_.InsideControl = comp.InsideControl Then
               If comp_.InsideItemTemplate = comp.InsideItemTemplate Then
                  chartlist.Add(comp_.Name)
               End If
            End If
         End If
      Next
      DataSouceListConverter.SetDataSources(datasources.ToArray)
      ' Like the data source list, the consumer list is set on the converter class, so the most
      ' recently built view decides the choices.
      ConsumerListConverter.SetConsumers(chartlist.ToArray)
   End Sub

   <ShowRereshDataSource()> _
   <DisplayName("Data source name")> <Category("[Application generation]")> _
   <TypeConverter(GetType(DataSouceListConverter))> _
   <Description("Name of the data source.")> _
   Public Property DataSourceName() As Object
      Get
         Return _DataSourceName
      End Get
      Set(ByVal value As Object)
         Dim att As String
         ' On a change away from a non-empty name, each property name from av whose string equals
         ' the old name is rewritten with the new one, keeping references in step with the rename.
         If Me._DataSourceName <> "" Then
            For Each att In av.GetPropertyNames()
               If av.GetPropertyString(att, False, Nothing) = Me._DataSourceName Then
                  av.CreateOrUpdatePassthroughAttribute(att, CStr(value))
               End If
            Next
         End If

         ' Stored only after the rewrite loop, because the loop matches against the previous name.
         Me._DataSourceName = value

      End Set
   End Property

   <DisplayName("Consumer")> <Category("[Application generation]")> _
   <TypeConverter(GetType(ConsumerListConverter))> _
   <Description("Specifies a consumer of this control")> _
   Public Property Consumers() As Object
      Get
         Return _Consumer
      End Get
      Set(ByVal value As Object)
         _Consumer = value
      End Set
   End Property

End Class

''' <summary>
''' Gives filter operator properties a fixed drop-down of twelve operators: six comparisons and six
''' string matches.
''' </summary>
Public Class FilterOperatorConverter
   Inherits StringConverter

   Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
      Return True
   End Function

   ''' <summary>
   ''' Exclusive, so the grid offers only the listed values and no free-text entry.
   ''' </summary>
   Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
      Return True
   End Function

   Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As StandardValuesCollection
      Return New StandardValuesCollection(New String() {"=", "<>", "<", "<=", ">", ">=", "STARTS_WITH", "CONTAINS", "ENDS_WITH", "NOT_STARTS_WITH", "NOT_CONTAINS", "NOT_ENDS_WITH"})
   End Function
End Class

''' <summary>
''' Supplies ChartType choices whose set depends on the shared originalChartType field.
''' </summary>
Public Class ChartTypeConverter
   Inherits StringConverter

   ''' <summary>
   ''' Shared across all instances and set by each BaseChart constructor, so the last chart built
   ''' decides the list.
   ''' </summary>
   Public Shared originalChartType As String

   Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
      Return True
   End Function

   Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
      Return True
   End Function

   Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As StandardValuesCollection
      ' "Multi-Line" starts with "Multi", so the three multi-series types are offered; "Pie" or
      ' Nothing gives Bar, Column, Line and Pie. Switching between the two groups is therefore not
      ' offered.
      If originalChartType IsNot Nothing AndAlso originalChartType.StartsWith("Multi") Then
         Return New StandardValuesCollection(New String() {"Multi-Bar", "Multi-Column", "Multi-Line"})
      Else
         Return New StandardValuesCollection(New String() {"Bar", "Column", "Line", "Pie"})
      End If
   End Function
End Class

End Namespace
