Imports System.ComponentModel
Imports PropertyGridValues = GalvaVik.Designer.Cdf.Constants.PropertyGridValues

Namespace DesignerUI.Controls

''' <summary>
''' A drop-down of the property grid that offers only the values GetValues gives.
''' </summary>
Public MustInherit Class FixedListConverter
   Inherits StringConverter

   Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
      Return True
   End Function

   Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
      Return True
   End Function

   Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As StandardValuesCollection
      Return New StandardValuesCollection(GetValues())
   End Function

   Protected MustOverride Function GetValues() As ICollection
End Class

''' <summary>
''' "Default" leaves the setting to the application generation options; True and False set it.
''' </summary>
Public Class AdvanceBooleanConverter
   Inherits FixedListConverter
   Protected Overrides Function GetValues() As ICollection
      Return New String() {"Default", "True", "False"}
   End Function
End Class

''' <summary>
''' The display behaviours of an ASP.NET validator.
''' </summary>
Public Class RequiredValidatorDisplayConverter
   Inherits FixedListConverter
   Protected Overrides Function GetValues() As ICollection
      Return [Enum].GetNames(GetType(System.Web.UI.WebControls.ValidatorDisplay))
   End Function
End Class

Public Class InitialRowDisplayStyleConverter
   Inherits FixedListConverter
   Protected Overrides Function GetValues() As ICollection
      Return [Enum].GetNames(GetType(Designer.InitialRowDisplayStyleType))
   End Function
End Class

''' <summary>
''' Single or multiple selection of a list, as ConvertToListControl reads it.
''' </summary>
Public Class SelectorModeConverter
   Inherits FixedListConverter
   Protected Overrides Function GetValues() As ICollection
      Return [Enum].GetNames(GetType(System.Web.UI.WebControls.ListSelectionMode))
   End Function
End Class

''' <summary>
''' The choices of the charts wizard for what a bar shows.
''' </summary>
Public Class ShowInsideBarConverter
   Inherits FixedListConverter
   Protected Overrides Function GetValues() As ICollection
      Return New String() {"Label inside bar", "Value at bar end", "Nothing"}
   End Function
End Class

''' <summary>
''' The statistics a table statistic computes (TableStatisticStyleBinder).
''' </summary>
Public Class TableStatisticQueryFunctionConverter
   Inherits FixedListConverter
   Protected Overrides Function GetValues() As ICollection
      Return New String() {"Count", "Sum"}
   End Function
End Class

''' <summary>
''' The operators of a search filter, as the search step stores them.
''' </summary>
Public Class SearchOperatorConverter
   Inherits FixedListConverter
   Protected Overrides Function GetValues() As ICollection
      Return New String() {"Contains", "Equals", "Starts_With", "Ends_With"}
   End Function
End Class

''' <summary>
''' How child panels are laid out (the tab container generator knows Tabbed and Stacked).
''' </summary>
Public Class TabConverter
   Inherits FixedListConverter
   Protected Overrides Function GetValues() As ICollection
      Return New String() {"Tabbed", "Stacked"}
   End Function
End Class

Public Class AutoTypeAheadSearchConverter
   Inherits FixedListConverter
   Protected Overrides Function GetValues() As ICollection
      Dim values As New List(Of String)({"Default"})
      values.AddRange(PropertyGridValues.AutoTypeAheadSearchValueList)
      Return values.ToArray()
   End Function
End Class

Public Class AutoTypeAheadDisplayFoundTextConverter
   Inherits FixedListConverter
   Protected Overrides Function GetValues() As ICollection
      Dim values As New List(Of String)({"Default"})
      values.AddRange(PropertyGridValues.AutoTypeAheadDisplayFoundTextValueList)
      Return values.ToArray()
   End Function
End Class

''' <summary>
''' The data sources of the chart's container, as the chart last set them (Chart.New).
''' </summary>
Public Class DataSouceListConverter
   Inherits FixedListConverter

   Private Shared _dataSources As String() = New String() {}

   Friend Shared Sub SetDataSources(ByVal dataSources As String())
      _dataSources = dataSources
   End Sub

   Protected Overrides Function GetValues() As ICollection
      Return _dataSources
   End Function
End Class

''' <summary>
''' The chart controls of the chart's container that may consume it, as the chart last set them.
''' </summary>
Public Class ConsumerListConverter
   Inherits FixedListConverter

   Private Shared _consumers As String() = New String() {}

   Friend Shared Sub SetConsumers(ByVal consumers As String())
      _consumers = consumers
   End Sub

   Protected Overrides Function GetValues() As ICollection
      Return _consumers
   End Function
End Class

End Namespace
