' Per-node flag dictionaries keyed by string start as Nothing and must be created before use.
Namespace DesignerUI
Public Class Group_Base

    Protected _isNodeEnabled As Dictionary(Of String, Boolean)
    Protected _compDefName As String
    ''' <summary>
    ''' Shared, so one value serves every instance and subclass.
    ''' </summary>
    Protected Shared _prevSelectedNodePath As String
    Protected _shouldPanelRefresh As Dictionary(Of String, Boolean)
    Protected _PanelType As String
    Protected _isNodeExpanded As Dictionary(Of String, Boolean)
    Protected _childToDispose As List(Of Control)
End Class
End Namespace
