' Stand-in for DevComponents.DotNetBar.ElementStyle and eStyleBorderType: the look of a tree, its
' background or a node (font, text colour, borders). The trees apply the font and text colour to
' their Windows Forms properties and reapply them when the style changes.

Namespace DotNetBar

    Public Enum eStyleBorderType
        None
        Solid
    End Enum

    Public Class ElementStyle
        Inherits Component

        Private _class As String = ""
        Private _name As String = ""
        Private _font As Font
        Private _textColor As Color = Color.Empty
        Private _borderColor As Color = Color.Empty

        ''' <summary>Raised when the font or the text colour changes.</summary>
        Public Event StyleChanged As EventHandler

        Public Property [Class]() As String
            Get
                Return _class
            End Get
            Set(ByVal value As String)
                _class = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Public Property Font() As Font
            Get
                Return _font
            End Get
            Set(ByVal value As Font)
                _font = value
                RaiseEvent StyleChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property TextColor() As Color
            Get
                Return _textColor
            End Get
            Set(ByVal value As Color)
                _textColor = value
                RaiseEvent StyleChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property BorderColor() As Color
            Get
                Return _borderColor
            End Get
            Set(ByVal value As Color)
                _borderColor = value
            End Set
        End Property

        Public Property BorderTop As eStyleBorderType
        Public Property BorderBottom As eStyleBorderType
        Public Property BorderLeft As eStyleBorderType
        Public Property BorderRight As eStyleBorderType
        Public Property BorderTopWidth As Integer
        Public Property BorderBottomWidth As Integer
        Public Property BorderLeftWidth As Integer
        Public Property BorderRightWidth As Integer
        Public Property BorderTopColor As Color
        Public Property BorderLeftColor As Color
        Public Property BorderRightColor As Color

        ''' <summary>True when any side has a solid border.</summary>
        Public ReadOnly Property HasBorder() As Boolean
            Get
                Return BorderTop = eStyleBorderType.Solid OrElse BorderBottom = eStyleBorderType.Solid OrElse _
                    BorderLeft = eStyleBorderType.Solid OrElse BorderRight = eStyleBorderType.Solid
            End Get
        End Property

    End Class

End Namespace
