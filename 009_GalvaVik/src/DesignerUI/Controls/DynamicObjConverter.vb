' Makes a property grid show dictionary-adapter values as expandable nodes whose collapsed row has
' blank text.
Namespace DesignerUI.Controls


    Friend Class DynamicObjConverter
        Inherits System.ComponentModel.ExpandableObjectConverter

        ' Overrides the ConvertTo method of TypeConverter.
        Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As [Object], ByVal destType As Type) As [Object]
            ' Only the adapter's summary text is blanked; the expand arrow and child rows still
            ' come from the base expandable converter.
            If TypeOf value Is DictionaryPropertyGridAdapter Then
                Return ""
            End If
        End Function
    End Class
End Namespace
