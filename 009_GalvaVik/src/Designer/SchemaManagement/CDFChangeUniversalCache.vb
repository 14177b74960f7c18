' Narrows the schema-manager cache to CDFChangeUniversal items: Add accepts only that type, and
' the default indexer casts what the base returns, throwing InvalidCastException if an item of
' another type was stored through the base.
Namespace Designer.SchemaManagement
    Class CDFChangeUniversalCache
        Inherits SchemaManagerCache

        Friend Overloads Sub Add(ByVal change As CDFChangeUniversal)
            MyBase.Add(change)
        End Sub

        Friend Overloads Sub Remove(ByVal key As Integer)
            MyBase.Remove(key)
        End Sub

        Default Public Shadows ReadOnly Property GetObject(ByVal key As Integer) As CDFChangeUniversal
            Get
                Return DirectCast(MyBase.GetObject(key), CDFChangeUniversal)
            End Get
        End Property

    End Class
End Namespace
