' Stand-in for href.Controls.PropGridEx.PropertySorter: a type converter that lists a class's
' properties in a property grid in the order of their PropertyOrder attributes (properties
' without one come last, by name).

Namespace Controls.PropGridEx

    Public Class PropertySorter
        Inherits ExpandableObjectConverter

        Public Overrides Function GetPropertiesSupported(ByVal context As ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, ByVal value As Object, ByVal attributes As Attribute()) As PropertyDescriptorCollection
            Dim properties As PropertyDescriptorCollection = TypeDescriptor.GetProperties(value, attributes)
            Dim entries As New List(Of KeyValuePair(Of Integer, String))
            For Each pd As PropertyDescriptor In properties
                Dim orderAttribute As PropertyOrderAttribute = CType(pd.Attributes(GetType(PropertyOrderAttribute)), PropertyOrderAttribute)
                Dim order As Integer = If(orderAttribute Is Nothing, Integer.MaxValue, orderAttribute.Order)
                entries.Add(New KeyValuePair(Of Integer, String)(order, pd.Name))
            Next
            entries.Sort(Function(a, b) If(a.Key <> b.Key, a.Key.CompareTo(b.Key), String.CompareOrdinal(a.Value, b.Value)))
            Dim names As New List(Of String)
            For Each entry As KeyValuePair(Of Integer, String) In entries
                names.Add(entry.Value)
            Next
            Return properties.Sort(names.ToArray())
        End Function

    End Class

End Namespace
