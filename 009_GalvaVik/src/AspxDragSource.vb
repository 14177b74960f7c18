' The nested drag object describes an ASPX item that the drag source offers to the designer
' through IDragNDropObject. It reports the type "ASPX" and has no field, table or alias name. It
' stores a single tag prototype and hands it out wrapped in a one-element array. Whether it may be
' dropped depends only on a stored flag, not on the section asked about. Clone builds a new object
' from the current item text, names, prototype, flag and row section.
Partial Friend Class AspxDragSource
    Inherits DesignerBase

    Partial Private Class AspxDragObject
        Implements GalvaVik.DesignerUI.IDragNDropObject
        ' Class that identifies an ASPX type field
        ' in the Drag Source.

        Friend Property TagPrototype() As String
            Get
                Return _tagPrototype
            End Get
            Set(ByVal value As String)
                _tagPrototype = value
            End Set
        End Property

        Friend Property ItemText() As String
            Get
                Return _itemText
            End Get
            Set(ByVal value As String)
                _itemText = value
            End Set
        End Property

        Friend Sub SetNames(ByVal nameList As List(Of String))
            ' List.ToArray makes a new array, so later changes to nameList do not show up in
            ' Names.
            _names = nameList.ToArray()
        End Sub

        ''' <summary>
        ''' This returns the stored array itself, not a copy, so a caller that changes its elements
        ''' changes this object's names.
        ''' </summary>
        Friend ReadOnly Property Names() As String() Implements GalvaVik.DesignerUI.IDragNDropObject.Names
            Get
                Return _names
            End Get
        End Property

        Friend Function CanDrop(ByVal sectionName As GalvaVik.Designer.RowSectionType) As Boolean Implements GalvaVik.DesignerUI.IDragNDropObject.CanDrop
            ' The sectionName argument is ignored, so every section gets the same answer.
            Return _canDrop
        End Function

        Friend ReadOnly Property ObjectType() As String Implements GalvaVik.DesignerUI.IDragNDropObject.ObjectType
            Get
                Return "ASPX"
            End Get
        End Property

        Friend ReadOnly Property FieldName() As String Implements GalvaVik.DesignerUI.IDragNDropObject.FieldName
            Get
                Return Nothing
            End Get
        End Property

        Friend ReadOnly Property TableName() As String Implements GalvaVik.DesignerUI.IDragNDropObject.TableName
            Get
                Return Nothing
            End Get
        End Property

        Private ReadOnly Property TableAliasName() As String Implements GalvaVik.DesignerUI.IDragNDropObject.TableAliasName
            Get
                Return Nothing
            End Get
        End Property

        Friend Property RowSection() As GalvaVik.DesignerUI.AAR.fg
            Get
                Return _rowSection
            End Get
            Set(ByVal value As GalvaVik.DesignerUI.AAR.fg)
                _rowSection = value
            End Set
        End Property

        ' ASPX tag prototype in a control list item
        Friend ReadOnly Property GetGenTagPrototype() As String() Implements GalvaVik.DesignerUI.IDragNDropObject.GetGenTagPrototype
            Get
                ' Dim value(0) has an upper bound of 0, so it makes an array of exactly one
                ' element.
                Dim value(0) As String
                value(0) = _tagPrototype
                Return value
            End Get
        End Property

        Friend Function Clone() As AspxDragObject
            Dim copy As AspxDragObject = New AspxDragObject(_itemText, _names, _tagPrototype, _canDrop, _rowSection)
            Return copy
        End Function

    End Class
End Class
