' Holds a named set of join lists as a plain data object, with one property for the name and one
' for the array of JoinsListType.
Namespace DesignerUI
    Public Class NewJoins
        Private joinListField() As Global.GalvaVik.Designer.Cdf.Generated.JoinsListType
        Private _name As String

        Public Property JoinList() As Global.GalvaVik.Designer.Cdf.Generated.JoinsListType()
            Get
                ' The stored array itself is returned, not a copy, so changes a caller makes to
                ' its elements are seen by this object too.
                Return Me.joinListField
            End Get
            Set(ByVal value As Global.GalvaVik.Designer.Cdf.Generated.JoinsListType())
                Me.joinListField = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return Me._name
            End Get
            Set(ByVal value As String)
                Me._name = value
            End Set
        End Property
    End Class

End Namespace
