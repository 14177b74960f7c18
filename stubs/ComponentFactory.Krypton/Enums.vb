' Stand-in for the Krypton Navigator enums the designer sets: the navigator mode, bar item sizing
' and the actions and display of the navigator's buttons.

Public Enum NavigatorMode
    BarTabGroup
    Group
    OutlookFull
End Enum

Public Enum BarItemSizing
    SameHeight
    SameWidth
    Individual
End Enum

Public Enum ButtonDisplay
    Hide
    ShowDisabled
    ShowEnabled
End Enum

Public Enum ButtonDisplayLogic
    None
    Context
End Enum

Public Enum CloseButtonAction
    None
    RemovePage
End Enum

Public Enum ContextButtonAction
    None
    SelectPage
End Enum

Public Enum DirectionButtonAction
    None
    MoveBar
    SelectPage
End Enum
