' Declares a drop item for a button placed in a row, holding a row key, label, button name, title,
' table name and a ButtonDescriptors.ButtonDescriptor. The descriptor assigned through Descriptor
' is the same object handed out as the IDragNDropObject payload, and the button name is the single
' entry in Names. No constructor is declared, so every field starts at its default and callers
' fill the item through the settable properties.
Namespace DesignerUI
    Friend Class RowDragDrop
        Inherits Global.DesignerBase

        ''' <summary>
        ''' Private nested class, so only RowDragDrop code builds these items.
        ''' </summary>
        Private Class RowButtonDropItem
            Implements IDragNDropObject

            Friend ReadOnly Property RowKey() As String
                Get
                    Return Me._rowKey
                End Get
            End Property
            Private _rowKey As String

            Friend Property Label() As String
                Get
                    Return Me._label
                End Get
                Set(ByVal newValue As String)
                    Me._label = newValue
                End Set
            End Property
            Private _label As String

            Friend Property ButtonName() As String
                Get
                    Return Me._buttonName
                End Get
                Set(ByVal newValue As String)
                    Me._buttonName = newValue
                End Set
            End Property
            Private _buttonName As String

            ''' <summary>
            ''' Builds a new one-element array from the current button name on each read; it holds
            ''' Nothing until ButtonName is set.
            ''' </summary>
            Friend ReadOnly Property Names() As String() Implements IDragNDropObject.Names
                Get
                    Dim nArr(0) As String
                    nArr(0) = Me._buttonName
                    Return nArr
                End Get
            End Property

            Friend ReadOnly Property FieldName() As String Implements IDragNDropObject.FieldName
                Get
                    Return Nothing
                End Get
            End Property

            ''' <summary>
            ''' RowButtons marks this as a row button, apart from the PageButtons type used for page
            ''' buttons.
            ''' </summary>
            Friend ReadOnly Property ObjectType() As String Implements IDragNDropObject.ObjectType
                Get
                    Return "RowButtons"
                End Get
            End Property

            ''' <summary>
            ''' Whatever is assigned here is also what Payload returns, so replacing the descriptor
            ''' changes the payload the drag-and-drop code sees.
            ''' </summary>
            Friend Property Descriptor() As ButtonDescriptors.ButtonDescriptor
                Get
                    Return Me._descriptor
                End Get
                Set(ByVal newValue As ButtonDescriptors.ButtonDescriptor)
                    Me._descriptor = newValue
                End Set
            End Property
            Private _descriptor As ButtonDescriptors.ButtonDescriptor

            ''' <summary>
            ''' Same object as Descriptor, typed as Object for the interface; Nothing until a
            ''' descriptor is assigned.
            ''' </summary>
            Friend ReadOnly Property Payload() As Object Implements IDragNDropObject.Payload
                Get
                    Return Me._descriptor
                End Get
            End Property

            Friend ReadOnly Property TableName() As String Implements IDragNDropObject.TableName
                Get
                    Return Me._tableName
                End Get
            End Property
            Private _tableName As String

            Private ReadOnly Property TableAliasName() As String Implements IDragNDropObject.TableAliasName
                Get
                    Return Nothing
                End Get
            End Property

            Friend Property Title() As String
                Get
                    Return Me._title
                End Get
                Set(ByVal newValue As String)
                    Me._title = newValue
                End Set
            End Property
            Private _title As String

        End Class

    End Class

End Namespace
