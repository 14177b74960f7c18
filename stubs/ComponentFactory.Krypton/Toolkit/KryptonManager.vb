' Stand-in for ComponentFactory.Krypton.Toolkit.KryptonManager: the application-wide look; with
' GlobalApplyToolstrips the tool strips are drawn by the professional renderer.

Public Class KryptonManager
    Inherits Component

    Private _globalApplyToolstrips As Boolean

    Public Property GlobalApplyToolstrips() As Boolean
        Get
            Return _globalApplyToolstrips
        End Get
        Set(ByVal value As Boolean)
            _globalApplyToolstrips = value
            If value Then ToolStripManager.RenderMode = ToolStripManagerRenderMode.Professional
        End Set
    End Property

End Class
