' Keeps schema-management objects in a Hashtable keyed by each object's own GetHashCode value.
' Typed subclasses cover table definitions, table schema managers and migration managers. Callers
' add an object, later fetch or remove it by that integer hash code, and can clear the cache or
' enumerate all stored values. The subclasses only narrow the parameter and return types, casting
' the stored Object back.
Imports System.Collections

Namespace Designer.SchemaManagement

    Friend Class CurrentTableDefinitionCache
        Inherits SchemaManagerCache

        Friend Overloads Sub Add(ByVal currentTableDefinition As XmlTableDefinition)
            MyBase.Add(currentTableDefinition)
        End Sub

        Friend Overloads Sub Remove(ByVal GetHashCode As Integer)
            MyBase.Remove(GetHashCode)
        End Sub

        Public Overloads ReadOnly Default Property GetObject(ByVal key As Integer) As XmlTableDefinition
            Get
                Return _
                    CType(MyBase.GetObject(key), XmlTableDefinition)
            End Get
        End Property
    End Class ' CurrentTableDefinitionCache

    Friend Class TableSchemaManagerCache
        Inherits SchemaManagerCache

        Friend Overloads Sub Add(ByVal manager As TableSchemaManager)
            MyBase.Add(manager)
        End Sub

        Friend Overloads Sub Remove(ByVal key As Integer)
            MyBase.Remove(key)
        End Sub

        Public Overloads ReadOnly Default Property GetObject(ByVal key As Integer) As TableSchemaManager
            Get
                Return _
                    CType(MyBase.GetObject(key), TableSchemaManager)
            End Get
        End Property
    End Class ' TableSchemaManagerCache


    Friend Class CDFFileMigrationManagerCache
        Inherits SchemaManagerCache

        Friend Overloads Sub Add(ByVal manager As CDFFileMigrationManager)
            MyBase.Add(manager)
        End Sub

        Friend Overloads Sub Remove(ByVal key As Integer)
            MyBase.Remove(key)
        End Sub

        Public Overloads ReadOnly Default Property GetObject(ByVal key As Integer) As CDFFileMigrationManager
            Get
                Return _
                    CType(MyBase.GetObject(key), CDFFileMigrationManager)
            End Get
        End Property
    End Class ' CDFFileMigrationManagerCache

    Friend Class SchemaManagerCache

        Private Cache As Hashtable

        Public Sub New()
            ' A capacity of 100 is only a starting size; the table grows past it.
            Cache = New Hashtable(100)
        End Sub

        Friend Sub Add(ByVal obj As Object)
            ' Throws NullReferenceException when obj is Nothing. Removing an existing key first
            ' keeps Hashtable.Add from throwing on a duplicate. As a result, a later object with
            ' the same hash code replaces the earlier one.
            Dim HashCodeKey As Integer = obj.GetHashCode
            If Cache.ContainsKey(HashCodeKey) Then
                Cache.Remove(HashCodeKey)
            End If
            Cache.Add(HashCodeKey, obj)
        End Sub

        Friend Sub Remove(ByVal key As Integer)
            ' Unknown keys are ignored rather than raising an error.
            If Cache.ContainsKey(key) Then
                Cache.Remove(key)
            End If
        End Sub

        Public Overridable Default ReadOnly Property GetObject(ByVal key As Integer) As Object
            Get
                ' Hashtable returns Nothing for a missing key, and the typed subclasses pass that
                ' Nothing through their casts.
                Return Cache(key)
            End Get
        End Property

        Friend Sub Clear()
            Cache.Clear()
        End Sub

        Friend Function Values() As ICollection
            Return Cache.Values
        End Function

    End Class


End Namespace
