' Defines an abstract drag-and-drop base that satisfies IDragNDropObject by binding each interface
' member to a MustOverride member. Every concrete subclass must therefore implement all six
' read-only properties and the drop test before it compiles.
Namespace DesignerUI

    ' ====================================================
    '''@hide 
    Public MustInherit Class DragNDropObject
        Implements IDragNDropObject

        Public MustOverride ReadOnly Property Names() As String() Implements IDragNDropObject.Names

        Public MustOverride ReadOnly Property ObjectType() As String Implements IDragNDropObject.ObjectType

        ''' <summary>
        ''' Returns whether the object may be dropped into the given row section type.
        ''' </summary>
        Public MustOverride Function CanDrop(ByVal SectionType As GalvaVik.Designer.RowSectionType) As Boolean Implements IDragNDropObject.CanDrop

        Public MustOverride ReadOnly Property GetGenTagPrototype() As String() Implements IDragNDropObject.GetGenTagPrototype

        Public MustOverride ReadOnly Property TableName() As String Implements IDragNDropObject.TableName

        Public MustOverride ReadOnly Property TableAliasName() As String Implements IDragNDropObject.TableAliasName

        Public MustOverride ReadOnly Property FieldName() As String Implements IDragNDropObject.FieldName

    End Class

End Namespace
