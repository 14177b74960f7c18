' Stand-in for the Krypton Toolkit palette state objects (e.g. StateNormal.Tab.Content.ShortText
' .Font, TabStyles.TabCommon.StateNormal.Back.Color1): values kept for the control that owns them,
' which is told of each change and applies them where a Windows Forms property takes them.

''' <summary>Back colours of an element.</summary>
Public Class PaletteBack

    Private ReadOnly _changed As Action
    Private _color1 As Color = Color.Empty
    Private _color2 As Color = Color.Empty

    Public Sub New(ByVal changed As Action)
        _changed = changed
    End Sub

    Public Property Color1() As Color
        Get
            Return _color1
        End Get
        Set(ByVal value As Color)
            _color1 = value
            _changed()
        End Set
    End Property

    Public Property Color2() As Color
        Get
            Return _color2
        End Get
        Set(ByVal value As Color)
            _color2 = value
            _changed()
        End Set
    End Property

End Class

''' <summary>The font of a text.</summary>
Public Class PaletteContentText

    Private ReadOnly _changed As Action
    Private _font As Font

    Public Sub New(ByVal changed As Action)
        _changed = changed
    End Sub

    Public Property Font() As Font
        Get
            Return _font
        End Get
        Set(ByVal value As Font)
            _font = value
            _changed()
        End Set
    End Property

End Class

''' <summary>The content (texts) of an element.</summary>
Public Class PaletteContent

    Private ReadOnly _shortText As PaletteContentText

    Public Sub New(ByVal changed As Action)
        _shortText = New PaletteContentText(changed)
    End Sub

    Public ReadOnly Property ShortText() As PaletteContentText
        Get
            Return _shortText
        End Get
    End Property

End Class

''' <summary>The look of a tab in one state.</summary>
Public Class PaletteTabState

    Private ReadOnly _back As PaletteBack
    Private ReadOnly _content As PaletteContent

    Public Sub New(ByVal changed As Action)
        _back = New PaletteBack(changed)
        _content = New PaletteContent(changed)
    End Sub

    Public ReadOnly Property Back() As PaletteBack
        Get
            Return _back
        End Get
    End Property

    Public ReadOnly Property Content() As PaletteContent
        Get
            Return _content
        End Get
    End Property

End Class

''' <summary>The tab styles of a palette.</summary>
Public Class PaletteTabStyles

    Private ReadOnly _tabCommon As PaletteTabStyle

    Public Sub New(ByVal changed As Action)
        _tabCommon = New PaletteTabStyle(changed)
    End Sub

    Public ReadOnly Property TabCommon() As PaletteTabStyle
        Get
            Return _tabCommon
        End Get
    End Property

End Class

''' <summary>One tab style of a palette.</summary>
Public Class PaletteTabStyle

    Private ReadOnly _stateNormal As PaletteTabState

    Public Sub New(ByVal changed As Action)
        _stateNormal = New PaletteTabState(changed)
    End Sub

    Public ReadOnly Property StateNormal() As PaletteTabState
        Get
            Return _stateNormal
        End Get
    End Property

End Class
