' Stand-in for href.Controls.PropGridEx.PropertyOrderAttribute (written PropertyOrder or
' PropertyOrderAttribute): the place of a property in a property grid; PropertySorter reads it.

Namespace Controls.PropGridEx

    <AttributeUsage(AttributeTargets.Property)>
    Public Class PropertyOrderAttribute
        Inherits Attribute

        Private ReadOnly _order As Integer

        Public Sub New(ByVal order As Integer)
            _order = order
        End Sub

        Public ReadOnly Property Order() As Integer
            Get
                Return _order
            End Get
        End Property

    End Class

End Namespace
