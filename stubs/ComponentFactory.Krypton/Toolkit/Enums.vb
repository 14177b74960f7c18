' Stand-in for the Krypton Toolkit enums the designer sets: palette modes, orientations, tab and
' button styles and the three-state InheritBool.

Public Enum PaletteMode
    [Global]
    ProfessionalSystem
    Custom
End Enum

Public Enum VisualOrientation
    Top
    Bottom
    Left
    Right
End Enum

Public Enum ButtonOrientation
    Auto
    FixedTop
    FixedBottom
    FixedLeft
    FixedRight
End Enum

Public Enum TabStyle
    HighProfile
    StandardProfile
End Enum

Public Enum TabBorderStyle
    SquareEqualSmall
    RoundedOutsizeMedium
End Enum

Public Enum InheritBool
    Inherit
    [True]
    [False]
End Enum

Public Enum ButtonStyle
    Standalone
End Enum

Public Enum PaletteBackStyle
    ControlClient
End Enum
