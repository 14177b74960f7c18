' Holds the state for a source editor: a .NET project resolver, a docking manager and content for
' a button panel, view info, the current item, HTML text, a file name, loading and changed flags,
' and a shared list of open editors.
Namespace DesignerUI
Friend Class AAAAV

    Friend projectResolver As ActiproSoftware.SyntaxEditor.Addons.DotNet.Dom.DotNetProjectResolver
    ''' <summary>
    ''' Because the field is WithEvents, assigning a new object moves any Handles-clause handlers
    ''' from the old object to the new one.
    ''' </summary>
    Friend WithEvents objButtonPanelDockingManager As Crownwood.DotNetMagic.Docking.DockingManager
    Friend WithEvents objButtonPanelContent As Crownwood.DotNetMagic.Docking.Content
    Friend viewInfo As GalvaVik.DesignerUI.W.V
    Friend currentItem As Object
    Friend htmlText As String
    Friend fileName As String
    Friend isLoading As Boolean
    ''' <summary>
    ''' The list is Shared, so one list spans every instance.
    ''' </summary>
    Friend Shared openEditors As ArrayList
    Friend sourceChanged As Boolean

End Class

End Namespace
