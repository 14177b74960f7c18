' Represents a filter or action button as a draggable designer item, built from an optional button
' prototype. Its name is the prototype's ButtonActionType as text, or GoButton when there is no
' prototype, and that name goes into a BUTTON generation tag. It has no field or alias, and its
' drop decision is fixed at construction. Clone passes the same prototype and flags, then restores
' the name, which may have been changed through Name.
Imports GalvaVik.Designer

Namespace DesignerUI
    Friend Class FilterButtonsTreeObject
        Inherits DragNDropObject

#Region "Constructor"
        Public Sub New(ByVal tableName As String, ByVal tableCodeName As String, ByVal btnProtoType As ButtonControl, ByVal canDrop As Boolean)
            Me._tableName = tableName
            Me._tableCodeName = tableCodeName
            _buttonProtoType = btnProtoType
            Me._canDrop = canDrop
            ' For example, a prototype whose ButtonActionType text is Search gives the name
            ' Search, and a Nothing prototype gives GoButton.
            If btnProtoType IsNot Nothing Then
                _name = btnProtoType.ButtonActionType.ToString()
            Else
                _name = "GoButton"
            End If
            ' ObjectType is read once at construction and stored; ObjType returns this stored
            ' value, which is FilterButtons for this class.
            _objType = Me.ObjectType
        End Sub
#End Region

#Region "Private Variables"
        Private _tableName As String
        Private _tableCodeName As String
        Private _buttonProtoType As ButtonControl
        Private _canDrop As Boolean
        Private _name As String
        Private _objType As String
#End Region

#Region "Properties"
        Friend Property Name() As String
            Get
                Return Me._name
            End Get
            Set(ByVal Value As String)
                Me._name = Value
            End Set
        End Property

        Public Overrides ReadOnly Property Names() As String()
            Get
                Return New String() {Me._name}
            End Get
        End Property

        ''' <summary>
        ''' There is no field binding, so callers of FieldName and TableAliasName must handle
        ''' Nothing.
        ''' </summary>
        Public Overrides ReadOnly Property FieldName() As String
            Get
                Return Nothing
            End Get
        End Property

        Public Overrides Function CanDrop(ByVal sectionName As RowSectionType) As Boolean
            Return Me._canDrop
        End Function

        Public Overrides ReadOnly Property ObjectType() As String
            Get
                Return "FilterButtons"
            End Get
        End Property

        Public Overrides ReadOnly Property GetGenTagPrototype() As String()
            Get
                Return New String() {"<GEN:BUTTON Name=""" & Me._name & """ />"}
            End Get
        End Property

        Public Overrides ReadOnly Property TableName() As String
            Get
                Return Me._tableName
            End Get
        End Property

        Public Overrides ReadOnly Property TableAliasName() As String
            Get
                Return Nothing
            End Get
        End Property

        Friend ReadOnly Property ObjType() As String
            Get
                Return Me._objType
            End Get
        End Property

        Friend Property TableCodeName() As String
            Get
                Return Me._tableCodeName
            End Get
            Set(ByVal Value As String)
                Me._tableCodeName = Value
            End Set
        End Property

        Friend Function Clone() As FilterButtonsTreeObject
            ' The constructor resets the name from the prototype, so the source's current name is
            ' copied over it afterwards.
            Dim filterButtons As New FilterButtonsTreeObject(Me.TableName, Me.TableCodeName, Me.ButtonProtoType, Me._canDrop)
            filterButtons._name = Me._name
            Return filterButtons
        End Function

        Friend ReadOnly Property ButtonProtoType() As ButtonControl
            Get
                Return _buttonProtoType
            End Get
        End Property
#End Region

    End Class
End Namespace
