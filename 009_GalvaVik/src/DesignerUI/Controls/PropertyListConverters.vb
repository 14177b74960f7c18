Imports System.ComponentModel

Namespace DesignerUI.Controls

''' <summary>
''' "Default" leaves the setting to the application generation options; True and False set it.
''' </summary>
Public Class AdvanceBooleanConverter
   Inherits StringConverter

   Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
      Return True
   End Function

   Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
      Return True
   End Function

   Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As StandardValuesCollection
      Return New StandardValuesCollection(New String() {"Default", "True", "False"})
   End Function
End Class

''' <summary>
''' The display behaviours of an ASP.NET validator.
''' </summary>
Public Class RequiredValidatorDisplayConverter
   Inherits StringConverter

   Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
      Return True
   End Function

   Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
      Return True
   End Function

   Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As StandardValuesCollection
      Return New StandardValuesCollection([Enum].GetNames(GetType(System.Web.UI.WebControls.ValidatorDisplay)))
   End Function
End Class

Public Class InitialRowDisplayStyleConverter
   Inherits StringConverter

   Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
      Return True
   End Function

   Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
      Return True
   End Function

   Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As StandardValuesCollection
      Return New StandardValuesCollection([Enum].GetNames(GetType(Designer.InitialRowDisplayStyleType)))
   End Function
End Class

''' <summary>
''' The data sources of the chart's container, as the chart last set them (Chart.New).
''' </summary>
Public Class DataSouceListConverter
   Inherits StringConverter

   Private Shared _dataSources As String() = New String() {}

   Friend Shared Sub SetDataSources(ByVal dataSources As String())
      _dataSources = dataSources
   End Sub

   Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
      Return True
   End Function

   Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
      Return True
   End Function

   Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As StandardValuesCollection
      Return New StandardValuesCollection(_dataSources)
   End Function
End Class

''' <summary>
''' The chart controls of the chart's container that may consume it, as the chart last set them.
''' </summary>
Public Class ConsumerListConverter
   Inherits StringConverter

   Private Shared _consumers As String() = New String() {}

   Friend Shared Sub SetConsumers(ByVal consumers As String())
      _consumers = consumers
   End Sub

   Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
      Return True
   End Function

   Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
      Return True
   End Function

   Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As StandardValuesCollection
      Return New StandardValuesCollection(_consumers)
   End Function
End Class

End Namespace
