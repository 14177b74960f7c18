Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

Namespace DesignerUI

    ''' <summary>
    ''' The payloads the drag sources of the layout designer hand to a drop: what a dragged button,
    ''' filter button, panel or table was built from. The drag objects return them from Payload, and
    ''' the panel drop item tells panel and table payloads apart by their type.
    ''' </summary>
    Friend NotInheritable Class ButtonDescriptors

        Private Sub New()
        End Sub

        ''' <summary>
        ''' A dragged button: the button prototype (Nothing for pagination and Go buttons) and the
        ''' kind of object dragged ("Button", "GoButton" or "Pagination").
        ''' </summary>
        Friend Class ButtonDescriptor
            Private ReadOnly _prototype As ButtonControl
            Private ReadOnly _objectKind As String

            Friend Sub New(ByVal prototype As ButtonControl, ByVal objectKind As String)
                Me._prototype = prototype
                Me._objectKind = objectKind
            End Sub

            Friend ReadOnly Property Prototype() As ButtonControl
                Get
                    Return Me._prototype
                End Get
            End Property

            Friend ReadOnly Property ObjectKind() As String
                Get
                    Return Me._objectKind
                End Get
            End Property
        End Class

        ''' <summary>
        ''' A dragged filter button and the button prototype it was made from.
        ''' </summary>
        Friend Class FilterButtonDescriptor
            Private ReadOnly _prototype As ButtonControl

            Friend Sub New(ByVal prototype As ButtonControl)
                Me._prototype = prototype
            End Sub

            Friend ReadOnly Property Prototype() As ButtonControl
                Get
                    Return Me._prototype
                End Get
            End Property
        End Class

        ''' <summary>
        ''' A button dragged from the page's component definition, with its attribute group.
        ''' </summary>
        Friend Class fp
            Private ReadOnly _attributeGroup As ComponentAttributeGroup

            Friend Sub New(ByVal attributeGroup As ComponentAttributeGroup)
                Me._attributeGroup = attributeGroup
            End Sub

            Friend ReadOnly Property AttributeGroup() As ComponentAttributeGroup
                Get
                    Return Me._attributeGroup
                End Get
            End Property
        End Class

        ''' <summary>
        ''' The control-name suffix of a dropped panel type: panel controls are named after their
        ''' table code name followed by "TableControl" or "RecordControl". A type naming a table gives
        ''' "TableControl", any other type "RecordControl", and no type gives "".
        ''' </summary>
        Friend NotInheritable Class fh
            Private Sub New()
            End Sub

            Friend Shared Function T(ByVal panelType As String) As String
                If String.IsNullOrEmpty(panelType) Then Return ""
                If panelType.IndexOf("table", StringComparison.InvariantCultureIgnoreCase) >= 0 Then Return "TableControl"
                Return "RecordControl"
            End Function
        End Class

        ''' <summary>
        ''' The payload of a dragged panel; a panel drop item carrying one always makes a PANEL tag.
        ''' </summary>
        Friend Class fj
        End Class

        ''' <summary>
        ''' The payload of a dragged table panel.
        ''' </summary>
        Friend Class fl
        End Class

        ''' <summary>
        ''' The payload of a dragged third-party control.
        ''' </summary>
        Friend Class ff
        End Class

    End Class

End Namespace
