' ChangableRegions names page areas from EntirePage to PageFooter, plus OnlyCBfChanges.
' codeEditorControlsList stays Nothing until a Hashtable is assigned.
Namespace DesignerUI
Friend Class CodeEditorManager

    Friend Enum ChangableRegions
        EntirePage
        EntirePanel
        PageHeader
        VerticalMenu
        HorizontalMenu
        PanelHeader
        SearchFilter
        DropDownFilter
        ButtonPaginationBar
        DataViewArea
        PageButtons
        PageFooter
        OnlyCBfChanges
    End Enum


    Friend codeEditorControlsList As Hashtable


End Class
End Namespace
