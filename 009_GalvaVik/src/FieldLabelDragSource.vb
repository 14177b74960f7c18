' The nested drag object represents a field label offered to the designer through
' IDragNDropObject. It reports the type "FieldLabel" and builds a GEN:FIELDLABEL tag from its
' name. Names wraps the name in a new one-element array on each read, so callers cannot change the
' stored name through that array. The table name and alias come from the attached table's X and W,
' so Table must be set before either is read. The drop answer is a stored flag, whatever the
' section, and Payload returns Nothing.
Partial Friend Class FieldLabelDragSource
    Inherits DesignerBase

    Partial Private Class FieldLabelDragObject
        Implements GalvaVik.DesignerUI.IDragNDropObject
        ' Class that identifies a FieldLabel type field
        ' in the Drag Source.

        Friend Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Friend ReadOnly Property Names() As String() Implements GalvaVik.DesignerUI.IDragNDropObject.Names
            Get
                Return New String() {_name}
            End Get
        End Property

        Friend Function CanDrop(ByVal sectionName As GalvaVik.Designer.RowSectionType) As Boolean Implements GalvaVik.DesignerUI.IDragNDropObject.CanDrop
            Return _canDrop
        End Function

        Friend ReadOnly Property ObjectType() As String Implements GalvaVik.DesignerUI.IDragNDropObject.ObjectType
            Get
                Return "FieldLabel"
            End Get
        End Property

        Friend ReadOnly Property FieldName() As String Implements GalvaVik.DesignerUI.IDragNDropObject.FieldName
            Get
                ' A field name that is Nothing or only whitespace falls back to the literal
                ' "FieldName". A non-blank value such as " Qty " is returned untrimmed.
                If _fieldName Is Nothing OrElse _fieldName.Trim() = "" Then
                    Return "FieldName"
                End If
                Return _fieldName
            End Get
        End Property

        Friend Property Table() As GalvaVik.Designer.DesignerTable
            Get
                Return _table
            End Get
            Set(ByVal value As GalvaVik.Designer.DesignerTable)
                _table = value
            End Set
        End Property

        Friend ReadOnly Property TableName() As String Implements GalvaVik.DesignerUI.IDragNDropObject.TableName
            Get
                Return _table.X
            End Get
        End Property

        Private ReadOnly Property TableAliasName() As String Implements GalvaVik.DesignerUI.IDragNDropObject.TableAliasName
            Get
                Return _table.W
            End Get
        End Property

        Friend ReadOnly Property Payload() As Object Implements GalvaVik.DesignerUI.IDragNDropObject.Payload
            Get
                Return Nothing
            End Get
        End Property

        ' Field Label tag prototype in a control list item
        Friend ReadOnly Property GetGenTagPrototype() As String() Implements GalvaVik.DesignerUI.IDragNDropObject.GetGenTagPrototype
            Get
                Dim value(0) As String
                ' The doubled quotes put literal quotes in the text, so the name "Qty" gives
                ' <GEN:FIELDLABEL NAME="Qty" />. A name of Nothing concatenates as empty and gives
                ' NAME="".
                value(0) = "<GEN:FIELDLABEL NAME=""" + _name + """ />"
                Return value
            End Get
        End Property

    End Class
End Class
