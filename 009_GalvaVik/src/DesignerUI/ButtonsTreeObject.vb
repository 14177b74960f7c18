' Represents a draggable button-style tree item tied to a table: an image button, go button,
' pagination or menu button. When the item is dropped on a layout, it becomes a GEN tag. The
' constructor fixes the item's name, either from the button prototype's action type or from the
' object-type string. GetGenTagPrototype later uses that name and the object type to choose the
' tag. Drop permission is fixed at construction, and Clone keeps the current name instead of
' recomputing it.
Namespace DesignerUI
    ''' <summary>
    ''' This object represents a gen tree item for buttons in the treenode
    ''' </summary>
    Friend Class ButtonsTreeObject
        Inherits DragNDropObject

#Region "Constructor"
        Public Sub New(ByVal tableName As String, ByVal tableCodeName As String, ByVal btnProtoType As Designer.ButtonControl, ByVal canDrop As Boolean, ByVal objType As String)
            _tableName = tableName
            _tableCodeName = tableCodeName
            _buttonObjectType = objType
            _buttonProtoType = btnProtoType
            _canDrop = canDrop
            ' A prototype takes precedence: its action type decides the name, and objType is kept
            ' only for choosing the tag. Without a prototype, only "Pagination", "GoButton" and
            ' "MenuButton" produce a name, and any other objType leaves _name as Nothing.
            If Not btnProtoType Is Nothing Then
                _name = PageDefinitionPopulator.GetButtonName(btnProtoType.ButtonActionType)
            Else
                If objType = "Pagination" Then
                    _name = "Pagination"
                ElseIf objType = "GoButton" Then
                    _name = "GoButton"
                ElseIf objType = "MenuButton" Then
                    _name = "MenuButton"
                End If
            End If
            _objType = objType
        End Sub
#End Region

#Region "Private Variables"
        Private _tableName As String
        Private _tableCodeName As String
        ''' <summary>
        ''' The "Button" default is always replaced, because the constructor assigns objType to this
        ''' field.
        ''' </summary>
        Private _buttonObjectType As String = "Button"
        Private _buttonProtoType As Designer.ButtonControl
        Private _canDrop As Boolean
        Private _name As String
        Private _objType As String
#End Region

#Region "Properties"
        Friend Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property
        Public Overrides ReadOnly Property Names() As String()
            Get
                Return New String() {_name}
            End Get
        End Property
        Public Overrides ReadOnly Property FieldName() As String
            Get
                Return Nothing
            End Get
        End Property
        Public Overrides Function CanDrop(ByVal sectionName As GalvaVik.Designer.RowSectionType) As Boolean
            Return _canDrop
        End Function
        Public Overrides ReadOnly Property ObjectType() As String
            Get
                Return "Buttons"
            End Get
        End Property
        Public Overrides ReadOnly Property GetGenTagPrototype() As String()
            Get
                Dim genTagPrototype As String = ""
                ' Matches the object type case-sensitively. "Button" becomes an image button tag,
                ' "GoButton" and "MenuButton" both become plain button tags, and an unmatched type
                ' yields an array holding one empty string. For example, objType "Pagination" with
                ' name "Pagination" gives <GEN:PAGINATION Name="Pagination" />.
                If ObjType.Equals("Button") Then
                    genTagPrototype = "<GEN:IMAGEBUTTON Name=""" & _name & """ />"
                ElseIf ObjType.Equals("GoButton") Then
                    genTagPrototype = "<GEN:BUTTON Name=""" & _name & """ />"
                ElseIf ObjType.Equals("Pagination") Then
                    genTagPrototype = "<GEN:PAGINATION Name=""" & _name & """ />"
                ElseIf ObjType.Equals("MenuButton") Then
                    genTagPrototype = "<GEN:BUTTON Name=""" & _name & """ />"
                End If
                Return New String() {genTagPrototype}
            End Get
        End Property
        Public Overrides ReadOnly Property TableName() As String
            Get
                Return _tableName
            End Get
        End Property
        Public Overrides ReadOnly Property TableAliasName() As String
            Get
                Return Nothing
            End Get
        End Property
        Friend ReadOnly Property ObjType() As String
            Get
                Return _objType
            End Get
        End Property
        Friend Property TableCodeName() As String
            Get
                Return _tableCodeName
            End Get
            Set(ByVal value As String)
                _tableCodeName = value
            End Set
        End Property
        Friend Function Clone() As ButtonsTreeObject
            ' The constructor recomputes the name from the prototype or the type. The current name
            ' is therefore copied afterwards, so a renamed item keeps its name in the clone.
            Dim c As ButtonsTreeObject = New ButtonsTreeObject(TableName, TableCodeName, ButtonProtoType, _canDrop, _objType)
            c._name = _name
            Return c
        End Function
        Friend ReadOnly Property ButtonProtoType() As Designer.ButtonControl
            Get
                Return _buttonProtoType
            End Get
        End Property
        Friend ReadOnly Property ButtonObjectType() As String
            Get
                Return _buttonObjectType
            End Get
        End Property

#End Region
    End Class
End Namespace
