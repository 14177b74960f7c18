Namespace DesignerUI

    ''' <summary>
    ''' The chart types of the Chart type property: the four the charts wizard offers (the Tag
    ''' texts of its chart buttons). Only these can be chosen.
    ''' </summary>
    Class ChartTypeComboBox : Inherits System.ComponentModel.StringConverter

        Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overloads Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overloads Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            Dim chartTypes() As String = {"Column", "Bar", "Line", "Pie"}
            Return New System.ComponentModel.TypeConverter.StandardValuesCollection(chartTypes)
        End Function
    End Class

End Namespace
