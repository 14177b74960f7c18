' Lists what a control reports and does to take Edit menu commands: EditMenuManager reads the Can
' properties to enable items and calls the matching method on a click.
Namespace Global.GalvaVik.CSharpUtilities.MenuManagers

    ''' <summary>A control that takes the Edit menu's commands when it has the focus.</summary>
    Public Interface ISupportsEdit
        ReadOnly Property CanCut() As Boolean
        ReadOnly Property CanCopy() As Boolean
        ReadOnly Property CanPaste() As Boolean
        ReadOnly Property CanDelete() As Boolean
        ReadOnly Property CanUndo() As Boolean
        ReadOnly Property CanRedo() As Boolean
        ReadOnly Property CanSelectAll() As Boolean
        ''' <summary>
        ''' EditMenuManager reads none of CanShowProperties, UndoVisible or RedoVisible and never
        ''' calls ShowProperties.
        ''' </summary>
        ReadOnly Property CanShowProperties() As Boolean
        ReadOnly Property UndoVisible() As Boolean
        ReadOnly Property RedoVisible() As Boolean
        Sub Cut()
        Sub Copy()
        Sub Paste()
        Sub Delete()
        Sub Undo()
        Sub Redo()
        Sub ShowProperties()
    End Interface

End Namespace
