Imports System.Xml.Serialization

Namespace Designer
    ''' <summary>
    ''' One custom property of a panel, tab or tab container: a name and its value, kept in the
    ''' page definition as CustomProperty elements.
    ''' </summary>
    <System.Serializable(), _
     System.ComponentModel.DesignerCategory("code")> _
     Public Class CustomPropertyType

        Private nameField As String = ""

        Private valueField As String = ""

        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        Public Property Value() As String
            Get
                Return Me.valueField
            End Get
            Set(ByVal value As String)
                Me.valueField = value
            End Set
        End Property
    End Class
End Namespace
