' The nested drag object describes a footer item that the drag source offers through
' IDragNDropObject. It reports the type "Footer" and has no field, table or alias name. Its name
' is the only thing that identifies it. The name is exposed as a new one-element Names array and
' placed in a GEN:FOOTER tag prototype. Clone passes only the row section and the item text to the
' constructor.
Partial Friend Class FooterDragSource
    Inherits DesignerBase

    Partial Private Class FooterDragObject
        Implements GalvaVik.DesignerUI.IDragNDropObject

        ' Class that identifies a Footer type field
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
                ' A new array is built on every read, so changing the returned array leaves _name
                ' unchanged.
                Return New String() {_name}
            End Get
        End Property

        Friend ReadOnly Property ObjectType() As String Implements GalvaVik.DesignerUI.IDragNDropObject.ObjectType
            Get
                Return "Footer"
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

        Friend Property RowSection() As GalvaVik.DesignerUI.AAR.fm
            Get
                Return _rowSection
            End Get
            Set(ByVal value As GalvaVik.DesignerUI.AAR.fm)
                _rowSection = value
            End Set
        End Property

        ' Footer tag prototype in a control list item
        Friend ReadOnly Property GetGenTagPrototype() As String() Implements GalvaVik.DesignerUI.IDragNDropObject.GetGenTagPrototype
            Get
                Dim value(0) As String
                ' For the name "Totals" this gives <GEN:FOOTER Name="Totals" />, with the
                ' attribute written as "Name".
                value(0) = "<GEN:FOOTER Name=""" + _name + """ />"
                Return value
            End Get
        End Property

        Friend Function Clone() As FooterDragObject
            ' The constructor takes the row section and item text in that order, which is the
            ' reverse of the order in the ASPX object's Clone.
            Dim copy As FooterDragObject = New FooterDragObject(_rowSection, _itemText)
            Return copy
        End Function

    End Class
End Class
