' Holds a dialog's initialized flag, a shared default instance and helper, and Win32 close-command
' values.
Namespace DesignerUI
Friend Class dlgDefaultThemes

    Friend m_isInitialized As Boolean
    Shared m_defaultInstance As dlgDefaultThemes
    Friend Const WM_SYSCOMMAND As Integer = 274
    Friend Const SC_CLOSE As Integer = 61536
    Shared m_helper As UIHelper
End Class
End Namespace
