' Stores schema change values and wraps SchemaManagerCache in two typed caches. SchemaChange keeps
' a current value fixed when it is built, next to a new value and a user-specified value that can
' be edited later. ColumnSchemaChangesCache and ForeignKeyChangeCache pass Add and Remove straight
' to the base cache. Their default indexers cast what the base returns to ColumnSchemaChanges or
' ForeignKeyChange.
Imports System.Collections.Generic

Namespace Designer.SchemaManagement

    Class SchemaChange

        ''' <summary>
        ''' Only the constructor sets this, because the property has no setter.
        ''' </summary>
        Private _CurrentValue As String
        Friend ReadOnly Property CurrentValue() As String
            Get
                Return _CurrentValue
            End Get
        End Property

        Private _NewValue As String
        Friend Property NewValue() As String
            Get
                Return _NewValue
            End Get
            Set(ByVal value As String)
                _NewValue = value
            End Set
        End Property

        Private _UserSpecified As String
        Friend Property UserSpecified() As String
            Get
                Return _UserSpecified
            End Get
            Set(ByVal value As String)
                _UserSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' The current value goes into the backing field directly, since its property is read-only;
        ''' the other two values go through their setters.
        ''' </summary>
        Friend Sub New(ByVal currentValue As String, ByVal newValue As String, ByVal userSpecified As String)
            _CurrentValue = currentValue
            Me.NewValue = newValue
            Me.UserSpecified = userSpecified
        End Sub
    End Class

    Class ColumnSchemaChangesCache
        Inherits SchemaManagerCache
        Friend Overloads Sub Add(ByVal manager As ColumnSchemaChanges)
            MyBase.Add(manager)
        End Sub

        Friend Overloads Sub Remove(ByVal key As Integer)
            MyBase.Remove(key)
        End Sub

        Public Overloads Default ReadOnly Property GetObject(ByVal key As Integer) As ColumnSchemaChanges
            Get
                ' CType throws InvalidCastException if the object stored under key is not a
                ' ColumnSchemaChanges.
                Return CType(MyBase.GetObject(key), ColumnSchemaChanges)
            End Get
        End Property


    End Class

    Class ForeignKeyChangeCache
        Inherits SchemaManagerCache
        Friend Overloads Sub Add(ByVal fkChange As ForeignKeyChange)
            MyBase.Add(fkChange)
        End Sub

        Friend Overloads Sub Remove(ByVal key As Integer)
            MyBase.Remove(key)
        End Sub

        Public Overloads Default ReadOnly Property GetObject(ByVal key As Integer) As ForeignKeyChange
            Get
                ' CType throws InvalidCastException if the object stored under key is not a
                ' ForeignKeyChange.
                Return CType(MyBase.GetObject(key), ForeignKeyChange)
            End Get
        End Property


    End Class

End Namespace
