' Stand-in for ComponentFactory.Krypton.Toolkit.KryptonPalette: a custom palette (tab colours over
' a base palette mode); controls given the palette apply its values and are told when they change.

Public Class KryptonPalette
    Inherits Component

    Private ReadOnly _tabStyles As PaletteTabStyles
    Private _allowFormChrome As InheritBool = InheritBool.Inherit
    Private _basePaletteMode As PaletteMode = PaletteMode.Global

    ''' <summary>Raised when a palette value changes.</summary>
    Public Event Changed As EventHandler

    Public Sub New()
        _tabStyles = New PaletteTabStyles(Sub() RaiseEvent Changed(Me, EventArgs.Empty))
    End Sub

    Public ReadOnly Property TabStyles() As PaletteTabStyles
        Get
            Return _tabStyles
        End Get
    End Property

    ''' <summary>Whether forms draw their own chrome with the palette; kept as given.</summary>
    Public Property AllowFormChrome() As InheritBool
        Get
            Return _allowFormChrome
        End Get
        Set(ByVal value As InheritBool)
            _allowFormChrome = value
        End Set
    End Property

    Public Property BasePaletteMode() As PaletteMode
        Get
            Return _basePaletteMode
        End Get
        Set(ByVal value As PaletteMode)
            _basePaletteMode = value
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Set
    End Property

End Class
