' Wraps a single object-name string, given at construction and readable or replaceable through the
' ObjectName property.
Namespace Designer

Friend Class CodeAppliesTo

    Friend Sub New(ByVal paramObjName As String)
        ObjectName = paramObjName
    End Sub

    Private _objectName As String
    Friend Property ObjectName() As String
        Get
            Return _objectName
        End Get
        Set(ByVal value As String)
            _objectName = value
        End Set
    End Property

End Class

End Namespace
