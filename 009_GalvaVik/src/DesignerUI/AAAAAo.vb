' Keeps a close-permission flag, a shared current item, a shared instance, and the Win32
' system-command close codes.
Namespace DesignerUI
Friend Class AAAAAo

    Friend allowClose As Boolean
    Friend Shared currentItem As X
    Friend Shared instance As AAAAAo

#Region "Constants"

    Friend Const WM_SYSCOMMAND As Integer = &H112
    Friend Const SC_CLOSE As Integer = &HF060

#End Region

End Class

End Namespace
