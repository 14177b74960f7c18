' Narrows the schema-manager cache to CDFChange items: Add accepts only that type, and the default
' indexer casts what the base returns, throwing InvalidCastException if another type was stored
' through the base.
Namespace Designer.SchemaManagement
    Class CDFChangeCache
        Inherits SchemaManagerCache

        Friend Overloads Sub Add(ByVal change As CDFChange)
            MyBase.Add(change)
        End Sub

        Friend Overloads Sub Remove(ByVal key As Integer)
            MyBase.Remove(key)
        End Sub

        Default Public Shadows ReadOnly Property GetObject(ByVal key As Integer) As CDFChange
            Get
                Return DirectCast(MyBase.GetObject(key), CDFChange)
            End Get
        End Property

    End Class
End Namespace
