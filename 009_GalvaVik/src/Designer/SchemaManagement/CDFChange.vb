' Defines two change records for schema management. CDFChange names a compositor, criteria for
' selecting it, a new value, an action (update, delete or inform the user) and the kind of
' reference involved. CDFChangeUniversal names a compositor, the element to modify and a value of
' any type. Each record overrides GetHashCode with a text key built from its identifying fields.
Namespace Designer.SchemaManagement

    ''' <summary>
    ''' Every property stays writable after construction and feeds GetHashCode, so changing an
    ''' instance while it is held in a hash-based collection leaves it under the wrong hash.
    ''' </summary>
    Class CDFChange
        Friend Sub New(ByVal action As ChangeAction, ByVal compositorName As String, ByVal compositorSelectionCriteria As String, ByVal newValue As String, ByVal type As ChangeType)
            Me.Action = action
            Me.CompositorName = compositorName
            Me.CompositorSelectionCriteria = compositorSelectionCriteria
            Me.NewValue = newValue
            Me.Type = type
        End Sub

        <System.Reflection.ObfuscationAttribute(Exclude:=True, ApplyToMembers:=True)> _
        Public Enum ChangeAction
            Update
            Delete
            InformUser
        End Enum

        <System.Reflection.ObfuscationAttribute(Exclude:=True, ApplyToMembers:=True)> _
        Public Enum ChangeType
            ''' <summary>
            ''' Declared first, so a field never assigned holds Any.
            ''' </summary>
            Any
            ForeignKey
            AdvancedQuery
            QueryLeft
            QueryRight
            SelectField
            SelectTable
            JoinLeftField
            JoinRightField
            OrderByColumn
            FilterJoinLeftField
            FilterJoinRightField
            Chart
        End Enum

        Friend Property Action() As ChangeAction
            Get
                Return _Action
            End Get
            Set(ByVal Value As ChangeAction)
                _Action = Value
            End Set
        End Property
        Friend Property CompositorName() As String
            Get
                Return _CompositorName
            End Get
            Set(ByVal Value As String)
                _CompositorName = Value
            End Set
        End Property
        Friend Property CompositorSelectionCriteria() As String
            Get
                Return _CompositorSelectionCriteria
            End Get
            Set(ByVal Value As String)
                _CompositorSelectionCriteria = Value
            End Set
        End Property
        Friend Property NewValue() As String
            Get
                Return _NewValue
            End Get
            Set(ByVal Value As String)
                _NewValue = Value
            End Set
        End Property
        Friend Property Type() As ChangeType
            Get
                Return _Type
            End Get
            Set(ByVal Value As ChangeType)
                _Type = Value
            End Set
        End Property
        Private _Action As ChangeAction
        Private _CompositorName As String
        Private _CompositorSelectionCriteria As String
        Private _NewValue As String
        Private _Type As ChangeType

        Public Overrides Function GetHashCode() As Integer
            ' Joins name, criteria and the numeric type with "<>": "Orders", "ID=3" and ForeignKey
            ' give "Orders<>ID=3<>1". Action and NewValue are left out, so an Update and a Delete
            ' on the same target hash alike, and a Nothing string joins as empty.
            Return (Me.CompositorName & "<>" & Me.CompositorSelectionCriteria & "<>" & CInt(Me.Type)).GetHashCode
        End Function
    End Class

    ''' <summary>
    ''' Keeps its own ChangeAction without InformUser and its own ChangeType holding only Any,
    ''' separate from the enums of CDFChange.
    ''' </summary>
    Class CDFChangeUniversal
        Friend Sub New(ByVal action As ChangeAction, ByVal newValue As Object, ByVal compositorName As String, ByVal elementNameToBeModified As String, ByVal type As ChangeType)
            Me.Action = action
            Me.NewValue = newValue
            Me.CompositorName = compositorName
            Me.ElementNameToBeModified = elementNameToBeModified
            Me.Type = type
        End Sub

        <System.Reflection.ObfuscationAttribute(Exclude:=True, ApplyToMembers:=True)> _
        Public Enum ChangeAction
            Update
            Delete
        End Enum

        Friend Property Action() As ChangeAction
            Get
                Return _Action
            End Get
            Set(ByVal Value As ChangeAction)
                _Action = Value
            End Set
        End Property
        Friend Property NewValue() As Object
            Get
                Return _newValue
            End Get
            Set(ByVal Value As Object)
                _newValue = Value
            End Set
        End Property
        Friend Property CompositorName() As String
            Get
                Return _CompositorName
            End Get
            Set(ByVal Value As String)
                _CompositorName = Value
            End Set
        End Property
        Friend Property ElementNameToBeModified() As String
            Get
                Return _ElementNameToBeModified
            End Get
            Set(ByVal Value As String)
                _ElementNameToBeModified = Value
            End Set
        End Property
        Friend Property Type() As ChangeType
            Get
                Return _Type
            End Get
            Set(ByVal Value As ChangeType)
                _Type = Value
            End Set
        End Property
        Private _Action As ChangeAction
        Private _newValue As Object
        Private _CompositorName As String
        Private _ElementNameToBeModified As String
        Private _Type As CDFChangeUniversal.ChangeType

        <System.Reflection.ObfuscationAttribute(Exclude:=True, ApplyToMembers:=True)> _
        Public Enum ChangeType
            Any
        End Enum


        Public Overrides Function GetHashCode() As Integer
            ' Uses the type's name and the new value's text: "Orders", "Caption", Any and "Total"
            ' give "Orders<>Caption<>Any<>Total"; a NewValue of Nothing makes ToString throw
            ' NullReferenceException.
            Return (Me.CompositorName & "<>" & Me.ElementNameToBeModified & "<>" & Me.Type.ToString & "<>" & _newValue.ToString).GetHashCode
        End Function
    End Class


End Namespace
