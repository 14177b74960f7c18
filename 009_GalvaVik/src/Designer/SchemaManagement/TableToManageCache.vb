' Typed wrapper over SchemaManagerCache for TableToManage objects. Add stores each table under its
' own hash code, and the indexer casts the stored Object back, giving Nothing for unknown keys.
Namespace Designer.SchemaManagement

    Friend Class TableToManageCache
        Inherits SchemaManagerCache

        Friend Overloads Sub Add(ByVal table As TableToManage)
            MyBase.Add(table)
        End Sub

        Friend Overloads Sub Remove(ByVal key As Integer)
            MyBase.Remove(key)
        End Sub

        Public Overloads ReadOnly Default Property GetObject(ByVal key As Integer) As TableToManage
            Get
                Return _
                    CType(MyBase.GetObject(key), TableToManage)
            End Get
        End Property
    End Class ' TableToManageCache

End Namespace
