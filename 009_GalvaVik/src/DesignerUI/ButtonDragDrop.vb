' Defines, inside a designer class, a drop item that represents one page button while it is
' dragged onto a layout. The constructor records the button's name, its attribute group, whether
' dropping is allowed and a type string, and the IDragNDropObject members expose those values to
' the drag-and-drop code. The generated tag text is built on demand from the attribute group's
' Type attribute and the current name, so renaming the item through ItemName changes every tag
' produced afterwards. Field, table and alias lookups return Nothing for a button.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

Namespace DesignerUI
    Friend Class ButtonDragDrop
        Inherits DesignerBase

        ''' <summary>
        ''' Private nested class, so only code inside ButtonDragDrop can create these items.
        ''' </summary>
        Private Class ButtonDropItem
            Implements IDragNDropObject

            ''' <summary>
            ''' The descriptor is built from the _attributeGroup field, so that field must be
            ''' assigned before the descriptor line; swapping the two would pass Nothing.
            ''' </summary>
            Public Sub New(ByVal buttonName As String, ByVal cag As ComponentAttributeGroup, ByVal allowDrop As Boolean, ByVal objType As String)
                Me._attributeGroup = cag
                Me._buttonName = buttonName
                Me._descriptor = New ButtonDescriptors.fp(Me._attributeGroup)
                Me._canDrop = allowDrop
                Me._typeName = objType
            End Sub
            Private _descriptor As ButtonDescriptors.fp = Nothing

            Friend Property ItemName() As String
                Get
                    Return Me._buttonName
                End Get
                Set(ByVal newValue As String)
                    Me._buttonName = newValue
                End Set
            End Property
            Private _buttonName As String

            ''' <summary>
            ''' Wraps the single button name in a one-element array; a new array is built on each
            ''' read, so a caller changing it does not change the item.
            ''' </summary>
            Friend ReadOnly Property Names() As String() Implements IDragNDropObject.Names
                Get
                    Dim nArr(0) As String
                    nArr(0) = Me._buttonName
                    Return nArr
                End Get
            End Property

            Friend ReadOnly Property AttributeGroup() As ComponentAttributeGroup
                Get
                    Return Me._attributeGroup
                End Get
            End Property
            Private _attributeGroup As ComponentAttributeGroup

            Friend ReadOnly Property FieldName() As String Implements IDragNDropObject.FieldName
                Get
                    Return Nothing
                End Get
            End Property

            ''' <summary>
            ''' The section argument is ignored: the answer is the allowDrop flag fixed at
            ''' construction, the same for every row section.
            ''' </summary>
            Friend Function CanDrop(ByVal sectionName As RowSectionType) As Boolean Implements IDragNDropObject.CanDrop
                Return Me._canDrop
            End Function
            Private _canDrop As Boolean

            Friend ReadOnly Property ObjectType() As String Implements IDragNDropObject.ObjectType
                Get
                    Return "PageButtons"
                End Get
            End Property

            ''' <summary>
            ''' The tag keyword comes from the trimmed Type attribute, falling back to BUTTON when
            ''' the attribute is absent or blank. Example: Type " LinkButton " and name Save give
            ''' &lt;GEN:LinkButton Name="Save" /&gt;, while no Type gives &lt;GEN:BUTTON Name="Save"
            ''' /&gt;.
            ''' </summary>
            Friend ReadOnly Property GetGenTagPrototype() As String() Implements IDragNDropObject.GetGenTagPrototype
                Get
                    Dim description As String = ""
                    ' IsAttributePresent is tested first, and AndAlso short-circuits, so
                    ' GetAttribute is only called for an attribute that exists.
                    If Me._attributeGroup.IsAttributePresent("Type") AndAlso Me._attributeGroup.GetAttribute("Type").Trim() <> "" Then
                        description = "<GEN:" & Me._attributeGroup.GetAttribute("Type").Trim() & " Name=""" & Me._buttonName & """ />"
                    Else
                        description = "<GEN:BUTTON Name=""" & Me._buttonName & """ />"
                    End If
                    Dim retArr(0) As String
                    retArr(0) = description
                    Return retArr
                End Get
            End Property

            Friend ReadOnly Property TableName() As String Implements IDragNDropObject.TableName
                Get
                    Return Nothing
                End Get
            End Property

            Private ReadOnly Property TableAliasName() As String Implements IDragNDropObject.TableAliasName
                Get
                    Return Nothing
                End Get
            End Property

            Friend ReadOnly Property TypeName() As String
                Get
                    Return Me._typeName
                End Get
            End Property
            Private _typeName As String

        End Class

    End Class

End Namespace
