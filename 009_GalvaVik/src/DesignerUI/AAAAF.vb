' A user control with per-instance links and a recent count. The welcome browser, URL, title, text
' and loaded flag are Shared across every instance.
Imports GalvaVik.Designer
Imports System.Collections

Namespace DesignerUI
Partial Friend Class AAAAF
    Inherits System.Windows.Forms.UserControl
    Friend _links As System.Collections.Hashtable

    Friend Shared _s_welcome_browser As System.Windows.Forms.WebBrowser
    Friend Shared _s_welcome_url As String
    Friend Shared _s_welcome_title As String
    Friend Shared _s_welcome_text As String
    Friend Shared _s_welcome_loaded As Boolean

    Friend _i_recent_count As Integer
End Class
End Namespace
