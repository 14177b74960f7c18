' Keeps an I/O module reference, enabled and disabled icons, and link-type and link-enabled flags.
Namespace DesignerUI
Friend Class AAAAH

    Friend ioModule As Main.U
    Friend DISABLED_ICON As Image
    Friend ENABLED_ICON As Image
    Friend isLinkType As Boolean
    Friend isLinkEnabled As Boolean
End Class

End Namespace
